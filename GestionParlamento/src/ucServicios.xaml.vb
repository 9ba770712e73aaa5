' Code-behind for a screen that shows the SERVICIOS table in a grid, built the same way as
' ucEnlaces but with no secondary lists. ObtieneBD sets the bd context that the grid binding and
' the permission lookup read, so it must be called before them.
Imports bdParlamento
Imports DevExpress.Data.Browsing
Imports DevExpress.Xpf.Docking
Imports zendaVex

Public Class ucServicios
    Private bd As parlamentoEntities

    Public Overrides Sub Cargado()
        ContenedorAplicacion.siEstado.IsVisible = False
        ContenedorAplicacion.btNuevo.IsVisible = False
        ContenedorAplicacion.btGuardar.IsVisible = True
    End Sub
    ''' <summary>
    ''' The flags are unused; the grid is bound to the SERVICIOS set of bd, and the state returned
    ''' is Buscando.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As zendaVex.Comun.EstadosAplicacion
        gcServicios.ItemsSource = bd.SERVICIOS
        Return zendaVex.Comun.EstadosAplicacion.Buscando
    End Function

    ''' <summary>
    ''' Left empty because this screen loads no lookup lists.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Servicios"

    End Sub


    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Servicios"

        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "SERVICIOS"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Servicios"

        End Get
    End Property


    Public Overrides Function ObtieneBD() As Object

        ' Replaces bd with a new connection to the first entry of the configured database list,
        ' using user-level logging.
        bd = Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0), bdParlamento.NivelLogs.InfoUsuario, "", "")
        Return bd
    End Function


    Public Overrides Function ObtienePermisos() As Permisos
        ' Uses the same AP.ADMINISTRATIVOS code as ucEnlaces, so both screens check one permission
        ' set for the current user.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.dsc.idUsuario)

    End Function


End Class
