' Shows the MAPEOSUSUARIOS set in a grid with a person picker, both fed from the one entity
' context held in bd. ObtieneBD must run before the other overrides, since the grid binding, the
' person list and the permission lookup all read bd and only it assigns it.
Imports GestionParlamento.Comun
Imports bdParlamento
Imports zendaVex.Comun
Imports System.Data.Entity

Partial Public Class ucMapeosUsuarios
    Inherits zendaVex.tsUserControl

    Dim bd As parlamentoEntities

    Public Overrides Sub Cargado()
        ContenedorAplicacion.siEstado.IsVisible = False
        ContenedorAplicacion.btNuevo.IsVisible = False

        ContenedorAplicacion.btGuardar.IsVisible = True
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As zendaVex.Comun.EstadosAplicacion
        ' Binds the entity set itself rather than a loaded list, and ignores the optional flags.
        gcMapeosUsuarios.ItemsSource = bd.MAPEOSUSUARIOS

        Return zendaVex.Comun.EstadosAplicacion.Navegar
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        ' Loads every person into memory first, then sorts the list by APELLIDOSNOMBRE for the
        ' combo box.
        Dim ListadoPersona = (From persona In bd.PERSONAS Select persona).ToList
        Dim listadoOrden = ListadoPersona.OrderBy(Function(x) x.APELLIDOSNOMBRE).ToList
        cbPersona.ItemsSource = listadoOrden
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Mapeos Usuarios"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String
        Get
            Return "Mapeos Usuarios"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            Return "MAPEOSUSUARIOS"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro() As String
        Get
            Return "Mapeos Usuarios"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As Object
        ' Opens a new context on the first configured database.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As zendaVex.Permisos
        ' Looks up the current user's rights under the AP.ADMINISTRATIVOS key.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.dsc.idUsuario)
    End Function
End Class
