Imports DevExpress.Xpf.Core
Imports System.Windows

Public Class ucCurso
    ''' <summary>
    ''' Database context for this control; only ObtieneBD assigns it, so ObtieneBD must run before
    ''' EstableceDCPrincipal or EstableceDataContextSecundarios, which query it.
    ''' </summary>
    Private bd As bdParlamento.parlamentoEntities
    ''' <summary>
    ''' Id of the course to edit; Nothing makes EstableceDCPrincipal create a new course instead.
    ''' </summary>
    Private _idCurso As Integer?
    Public Sub New(Optional idCurso As Integer? = Nothing)

        ' Inicialización de los componentes
        InitializeComponent()
        _idCurso = idCurso
    End Sub
    ''' <summary>
    ''' Course currently bound as DataContext; EstableceTitulo reads it, so EstableceDCPrincipal
    ''' must have run first.
    ''' </summary>
    Private ra As bdParlamento.CURSOS
    Public Overrides Sub Cargado()

    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As zendaVex.Comun.EstadosAplicacion
        Dim estadoResultado As zendaVex.Comun.EstadosAplicacion
        ' FuerzaNuevo wins even when an id was given, giving an empty course in state Nuevo;
        ' otherwise the stored course is loaded in state Modificar.
        If FuerzaNuevo OrElse Not _idCurso.HasValue Then
            ra = New bdParlamento.CURSOS
            Me.DataContext = ra
            estadoResultado = zendaVex.Comun.EstadosAplicacion.Nuevo
        Else
            ' First throws if no course has this id.
            ra = bd.CURSOS.First(Function(x) x.IDCURSO = _idCurso)
            estadoResultado = zendaVex.Comun.EstadosAplicacion.Modificar
        End If
        Me.DataContext = ra
        Return estadoResultado
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        ' Only enumerations in group "MODIMP" feed the teaching-mode combo.
        Dim Modelos = (From enumeracion In bd.ENUMERACIONES
                             Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "MODIMP"
                             Select enumeracion).ToList
        cbModoImparticion.ItemsSource = Modelos
        Dim Salas = (From sala In bd.SALAS
                     Select sala).ToList
        cbSala.ItemsSource = Salas
        ' These grids get the whole tables from bd, with no filter by course applied here.
        gcHorarios.ItemsSource = bd.HORARIOSCURSOS
        gcPersonas.ItemsSource = bd.PERSONASCURSOS
        gcProfesores.ItemsSource = bd.PROFESORESCURSOS
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Curso " & ra.DENOMINACION
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' Yields "Curso.Nuevo" for a new record, else the course id, e.g. id 7 gives
            ' "Curso.7".
            If Estado = zendaVex.Comun.EstadosAplicacion.Nuevo Then
                Return "Curso.Nuevo"
            Else
                Return "Curso." & CType(Me.DataContext, bdParlamento.CURSOS).IDCURSO.ToString()
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "CURSOS"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Cursos"
        End Get
    End Property
    Public Overrides Function ObtieneBD() As Object
        ' Replaces bd on each call, connecting to the first entry of Comun.dcn.BasesDatos.
        bd = bdParlamento.Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0), bdParlamento.NivelLogs.Avisos, "", "")
        Return bd
    End Function
    Public Overrides Function ObtienePermisos() As zendaVex.Permisos
        Dim p = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdParlamento.Utilidades.dsc.idUsuario)
        ' Create and modify rights are granted whatever the lookup under "AP.ADMINISTRATIVOS"
        ' returned.
        p.Nuevos = True
        p.Modificar = True
        Return p
    End Function

End Class
