Imports bdParlamento
Imports System.Windows

Public Class ucGrupoIncidencia

    ''' <summary>
    ''' Context returned by ObtieneBD. It is assigned nowhere else, so ObtieneBD must run before any
    ''' lookup in EstableceDCPrincipal or ObtienePermisos.
    ''' </summary>
    Private bd As parlamentoEntities
    ''' <summary>
    ''' Nothing means the form edits a new group. A value means it loads that existing group. Only
    ''' the constructor sets it.
    ''' </summary>
    Private _idGrupoIncidencia As Integer?
    Private ra As GRUPOSINCIDENCIAS

    Public Overrides Sub Cargado()

    End Sub

    ''' <summary>
    ''' Both branches bind ra as the DataContext. They differ only in where ra comes from and in the
    ''' state they return.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As zendaVex.Comun.EstadosAplicacion
        ' FuerzaNuevo wins even when an id was supplied, giving an unsaved empty group.
        If FuerzaNuevo OrElse Not _idGrupoIncidencia.HasValue Then
            ra = New GRUPOSINCIDENCIAS()
            Me.DataContext = ra
            Return zendaVex.Comun.EstadosAplicacion.Nuevos
        Else
            ' First throws if no row has this id, so the id must exist in the database.
            ra = bd.GRUPOSINCIDENCIAS.First(Function(x) x.IDGRUPOINCIDENCIA = _idGrupoIncidencia)
            Me.DataContext = ra
            Return zendaVex.Comun.EstadosAplicacion.Modificando
        End If
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        ' Depends on ra having been set by EstableceDCPrincipal. The grid shows the group's own
        ' subgroup collection.
        Me.gcSubgrupoIncidencia.ItemsSource = ra.SUBGRUPOSINCIDENCIAS
    End Sub

    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "GRUPOS INCIDENCIAS " & (CType(ra, GRUPOSINCIDENCIAS).DESCRIPCION)
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' Uses the current state, not _idGrupoIncidencia. A new record keeps the fixed key
            ' until the state changes, and after that the key comes from the DataContext's id.
            If Me.Estado = zendaVex.Comun.EstadosAplicacion.Nuevos Then
                Return "Grupos incidencias.Nuevo"
            Else
                Return "Grupo incidencia." & CType(DataContext, GRUPOSINCIDENCIAS).IDGRUPOINCIDENCIA.ToString
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "GRUPOSINCIDENCIAS"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "GruposIncidencias"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As Object
        ' Opens a fresh context on the first configured database and keeps it in bd for the other
        ' overrides.
        bd = bdParlamento.Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0), bdParlamento.NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As zendaVex.Permisos
        'como utilidad se ponen todos los permisos a nuevos
        Dim perm = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.dsc.idUsuario)
        ' Whatever the lookup returned, creating and modifying are always allowed here.
        perm.Nuevos = True
        perm.Modificar = True
        Return perm
    End Function

    ''' <summary>
    ''' Omitting the id opens the form on a new group, as the list screen does for its New button.
    ''' </summary>
    Public Sub New(Optional idGrupoincidencia As Integer? = Nothing)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _idGrupoIncidencia = idGrupoincidencia
    End Sub

    Private Sub ucGrupoIncidencia_EstadoCambiado(EstadoAnterior As zendaVex.Comun.EstadosAplicacion, EstadoNuevo As zendaVex.Comun.EstadosAplicacion) Handles Me.EstadoCambiado

    End Sub
End Class
