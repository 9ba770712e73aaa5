' Hosts a single list action inside an ApLineas container: generating a report for the age typed
' in teAño. The host hands itself over through EstableceApLin, and its Cargado event hides the
' select and invert buttons. EstableceDataContext then fills the action list and sets the default
' age. Running action 1 passes that age to Informes.ListadoPersonalConHijosMenores25. A shared
' helper also runs a yearly retributions summary for 2017 to 2019 behind a splash screen.
Imports bd = bdParlamento
Imports ent = bdParlamento.parlamentoEntities
Imports System.Data.Objects
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.NavBar
Imports DevExpress.Xpf.Bars
Imports zendaVex
Imports System.Linq.Dynamic
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.LayoutControl

Partial Public Class ucHijosMenoresDeUnosAnos
    Inherits UserControl
    Implements IApLineas

    ''' <summary>
    ''' Set only by ObtieneContexto, so that method must run before ObtienePermisos reads this
    ''' context.
    ''' </summary>
    Dim bd As ent

    Private WithEvents apLineas As ApLineas
    Private ElementosSeleccionados As New SelectionHelper(Of Integer)
    Friend _idNomina As Integer

    Public ReadOnly Property NombreTablaBase As String Implements ITabla.NombreTablaBase
        Get
            Return "ENUMERACIONES"
        End Get
    End Property
    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements ITabla.ObtieneContexto
        ' Connects to the first database listed in dcn with full logging and keeps the context in
        ' bd for the permission lookup.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Completo, "", "")
        Return bd
    End Function
    Public Function ObtieneCampoIndice() As String Implements ITabla.ObtieneCampoIndice
        Return "IDENUMERACION"
    End Function
    Public Sub Nuevo() Implements ITabla.Nuevo
    End Sub
    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        apLineas = ApLin
    End Sub

    Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos

        ' Needs apLineas set through EstableceApLin first, because the user id is read from its
        ' dsc.
        ObtienePermisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)
        ' Whatever the shared permissions grant, this view never deletes or creates records.
        ObtienePermisos.Eliminar = False
        ObtienePermisos.Nuevos = False

    End Function
    Private Sub apLineas_Cargado() Handles apLineas.Cargado
        apLineas.ContenedorL.btSeleccionar.IsVisible = False
        apLineas.ContenedorL.btInvertir.IsVisible = False
    End Sub
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IDataContext.EstableceDataContext
        Dim listAcciones As New List(Of Accion)
        listAcciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR LISTADO"})
        apLineas.ContenedorL.cbAcciones.ItemsSource = listAcciones
        ' Preselects action 1, the only entry, so the host can run it without the user picking
        ' one.
        apLineas.ContenedorL.beAcciones.EditValue = listAcciones.First.idAccion

        ' The default 25 lies inside the 0 to 99 range that teAño_Validate accepts.
        teAño.EditValue = 25

    End Sub

    Public ReadOnly Property Titulo As String Implements ILista.Titulo
        Get
            Return "Hijos Menores "
        End Get
    End Property
    Function ObtieneRejilla() As tsGridControl Implements ILista.ObtieneRejilla
        Return gcTipo
    End Function


    Private Sub apLineas_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles apLineas.EjecutarAccion
        Try
            Select Case idAccion
                Case 1
                    ' If the edit value cannot be converted, CInt throws, and the Catch below
                    ' shows the message.
                    Dim Año As Integer = CInt(teAño.EditValue)
                    Dim titulos() As Integer = (From x As TipoPersonal In gcTipo.ElementosSeleccionados Select x.id).ToArray
                    Informes.ListadoPersonalConHijosMenores25(Año)
            End Select


        Catch ex As Exception
            ' The error is shown but not rethrown, so the host stays open after a failed report.
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().


    End Sub

    Private Sub teAño_Validate(sender As Object, e As ValidationEventArgs)
        ' Or evaluates both comparisons, so -1 and 100 are rejected while 0 and 99 pass.
        If CInt(e.Value) < 0 Or CInt(e.Value) > 99 Then
            e.IsValid = False
        Else
            e.IsValid = True
        End If

    End Sub

    Friend Shared Sub RetribucionesTotales(bd As bdParlamento.parlamentoEntities, Año As Integer)
        ' Reuses a splash screen that is already showing instead of opening a second one.
        If Not DXSplashScreen.IsActive Then
            DXSplashScreen.Show(Of zendaVex.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
        End If
        DXSplashScreen.SetState("Generando Resumen Retribuciones Anuales Fondo Social...")
        Try
            ' Any year other than 2017, 2018 or 2019 matches no case, so the splash screen just
            ' opens and closes.
            Select Case Año
                Case 2017
                    RetribucionesTotales2017(bd, Año)
                Case 2018
                    RetribucionesTotales2018(bd, Año)
                Case 2019
                    RetribucionesTotales2019(bd, Año)
            End Select
        Catch ex As Exception
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")
            ' Rethrows with the original as inner exception after the message, so callers also see
            ' the failure; Finally closes the splash only if it is still active.
            Throw New Exception(ex.Message, ex)
        Finally
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        End Try
    End Sub
End Class
