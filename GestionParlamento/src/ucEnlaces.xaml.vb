' Code-behind for a screen that shows the ENLACES table in a grid and offers a section combo
' filled from enumerations of group SECWEB. It works through overrides of a base screen. ObtieneBD
' opens the context stored in bd, and the grid, combo and permission overrides then read that
' context, so it has to run before them.
Imports bdParlamento
Imports DevExpress.Data.Browsing
Imports DevExpress.Xpf.Docking
Imports zendaVex

Public Class ucEnlaces
    Private bd As parlamentoEntities

    ''' <summary>
    ''' Only Save stays visible on the shared toolbar; the status item and the New button are hidden
    ''' while this screen is loaded.
    ''' </summary>
    Public Overrides Sub Cargado()
        ContenedorAplicacion.siEstado.IsVisible = False
        ContenedorAplicacion.btNuevo.IsVisible = False
        ContenedorAplicacion.btGuardar.IsVisible = True
    End Sub
    ''' <summary>
    ''' All three flags are ignored: the grid is bound to the ENLACES set of bd on every call, and
    ''' the state returned is always Buscando.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As zendaVex.Comun.EstadosAplicacion
        gcEnlaces.ItemsSource = bd.ENLACES
        Return zendaVex.Comun.EstadosAplicacion.Buscando
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Dim enumeraciones_ = From enumeracion In bd.ENUMERACIONES _
                                Select enumeracion

        ' ToList runs the query once, so the combo gets a fixed list of the enumerations whose
        ' group code is SECWEB rather than a live query.
        Dim seccionWeb = (From enumeracion In enumeraciones_ Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "SECWEB").ToList

        cbSeccion.ItemsSource = seccionWeb


    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Enlaces"

    End Sub


    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Enlaces"

        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "ENLACES"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Enlaces"

        End Get
    End Property


    Public Overrides Function ObtieneBD() As Object
        ' Each call replaces bd with a new connection to the first configured database, and the
        ' grid keeps the earlier set until EstableceDCPrincipal runs again.
        bd = Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0), bdParlamento.NivelLogs.InfoUsuario, "", "")
        Return bd
    End Function


    ''' <summary>
    ''' Permissions for the logged-in user id are read through bd under the AP.ADMINISTRATIVOS code.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As Permisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.dsc.idUsuario)

    End Function


End Class
