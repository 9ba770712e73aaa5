' Lists control-schedule incidences in the grid gc, hiding rows that have a FECHABAJA unless
' cbIncidenciasBaja is checked, and opens ucIncidenciaControlHorario to create or edit one.
' ObtieneBD must run before EstableceDCPrincipal or ObtienePermisos, since both read the bd it
' assigns. Cargado sets YaCargado, and the checkbox handler reloads only after that, so filter
' events fired before the control is loaded start no query.
Imports System.Windows
Imports bdParlamento
Imports zendaVex

Public Class ucIncidenciasControlHorario
    Inherits zendaVex.tsUserControl
    Private bd As parlamentoEntities
    Private YaCargado As Boolean


    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'Ejecutado cuando el usercontrol se ha incorporado al visualtree
    Public Overrides Sub Cargado()
        ContenedorAplicacion.btGuardar.isvisible = True
        YaCargado = True
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As zendaVex.Comun.EstadosAplicacion
        Try
            Dim incidencias As List(Of INCIDENCIASCONTROLHORARIO)
            Dim per As IQueryable(Of INCIDENCIASCONTROLHORARIO)
            ' For example, with the box unchecked a row whose FECHABAJA is set is left out, while
            ' with it checked every row is loaded.
            If Not (Me.cbIncidenciasBaja.IsChecked) Then
                'Sólo mostramos los que no están dados de baja
                per = From i In bd.INCIDENCIASCONTROLHORARIO Where Not (i.FECHABAJA.HasValue) Select i
            Else
                per = From i In bd.INCIDENCIASCONTROLHORARIO Select i
            End If

            incidencias = per.ToList
            Me.DataContext = incidencias
            gc.ItemsSource = incidencias
            Return zendaVex.Comun.EstadosAplicacion.OK
        Catch ex As Exception
            ' After the message the function ends without an explicit Return, so the caller gets
            ' the enum's default value instead of OK.
            MsgBox(ex.Message)
        End Try
    End Function

    'Si queremos que se actualice el data context de controles secundarios (por ejemplo lookupedit),
    'podemos hacerlo aquí
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Incidencias"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Incidencias"
        End Get

    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "INCIDENCIASCONTROLHORARIO"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Incidencias"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As Object
        ' Builds a fresh context from the first database of the shared connection data, replacing
        ' any earlier bd.
        bd = Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.dsc.idUsuario)
    End Function

    Private Sub Nuevo() Handles Me.BotonNuevoPulsado
        Dim CL As New ucIncidenciaControlHorario
        Dim vp As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(CL, vp.grupodoc, Nothing, Comun.dcfg, Comun.dcn, 0, Utilidades.dsc, Comun.OtrosParametros, Nothing, True)

    End Sub

    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' The selected row's idIncidencia is read late-bound into idCuenta, and this needs at
        ' least one selected row.
        Dim idCuenta As Integer = CInt(Me.gc.SelectedItems(0).idIncidencia)
        Dim CL As New ucIncidenciaControlHorario
        Dim vp As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(CL, vp.grupodoc, Nothing, Comun.dcfg, Comun.dcn, 0, Utilidades.dsc, Comun.OtrosParametros, idCuenta, True)

    End Sub

    Private Sub cbFiltros_checked(sender As Object, e As RoutedEventArgs)
        If Me.YaCargado Then
            ' Passes False for all three flags, so each toggle reloads in the foreground without
            ' forcing a new record or a refresh.
            Me.EstableceDCPrincipal(False, False, False)
        End If
    End Sub

End Class
