Imports zendaVex.Comun
Imports bdParlamento
Imports DevExpress.Xpf.Grid

Public Class ucGruposIncidencias
    ''' <summary>
    ''' Assigned only in ObtieneBD. Both the grid load and the permission checks read it.
    ''' </summary>
    Dim bd As parlamentoEntities

#Region "Botonera"
    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Public Overrides Sub Cargado()
        ' The list screen exposes the New button, which raises BotonNuevoPulsado.
        ContenedorAplicacion.btNuevo.IsVisible = True

    End Sub

    Private Sub Nuevo() Handles Me.BotonNuevoPulsado
        ' No id is passed, so the detail form starts in the Nuevos state.
        Comun.AbrirAP(New ucGrupoIncidencia())
    End Sub

#End Region

#Region "Funcionalidades"

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As zendaVex.Comun.EstadosAplicacion

        ' Materialises every group into memory with ToList before binding, so the grid shows a
        ' snapshot rather than a live query.
        Me.gcGruposIncidencias.ItemsSource = bd.GRUPOSINCIDENCIAS.ToList()
        Return zendaVex.Comun.EstadosAplicacion.SeleccionandoRegistro
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Grupos Incidencias"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Grupos Incidencias"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "GRUPOSINCIDENCIAS"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro() As String
        Get
            Return "Grupos Incidencias"
        End Get
    End Property
    Public Overrides Function ObtieneBD() As Object
        bd = bdParlamento.Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0), bdParlamento.NivelLogs.Normal, "", "")
        Return bd
    End Function
    Public Overrides Function ObtienePermisos() As zendaVex.Permisos
        'como utilidad se ponen todos los permisos a nuevos
        Dim perm = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.dsc.idUsuario)
        ' As in the detail form, creating and modifying are forced on after the lookup.
        perm.Nuevos = True
        perm.Modificar = True
        Return perm
    End Function

    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Opening a row is checked against "AP.ADMINISTRADORES", not the "AP.ADMINISTRATIVOS" key
        ' used by ObtienePermisos. Nothing opens unless Consultar is set.
        Dim pm = Comun.ObtienePermisos(bd, "AP.ADMINISTRADORES", Utilidades.dsc.idUsuario)
        If pm.Consultar Then
            ' The grid's current item supplies the id, so the detail form loads that existing
            ' group and returns Modificando.
            Dim _idgrupoIncidencia = CType(Me.gcGruposIncidencias.CurrentItem, GRUPOSINCIDENCIAS).IDGRUPOINCIDENCIA

            Comun.AbrirAP(New ucGrupoIncidencia(_idgrupoIncidencia))
        End If
    End Sub

#End Region

End Class
