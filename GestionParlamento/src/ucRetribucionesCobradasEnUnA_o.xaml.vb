' A WPF user control that plugs into the zendaVex.ApLineas line host through IApLineas, showing a
' personnel-type grid and a year editor. ObtienePermisos and the action handler read the apLineas
' and bd fields, which EstableceApLin and ObtieneContexto set, so those two must run first.
' EstableceDataContext registers a single action and a default year. Running that action passes
' the year to RetribucionesTotales, which dispatches to a per-year routine under a splash screen.
Imports bd = bdParlamento
Imports System.Data.Objects
Imports norbeno.Datos
Imports DevExpress.Xpf.Core
Imports zendaVex
Partial Public Class ucRetribucionesCobradasEnUnAño
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApLineas
    Dim bd As bd.parlamentoEntities

    Private WithEvents apLineas As zendaVex.ApLineas

    Dim ElementosSeleccionados As New zendaVex.SelectionHelper(Of Integer)
    Friend _idNomina As Integer

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' Opens the first database of the connection data and keeps it in the bd field, which
        ' later permission checks and actions reuse.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Detallado, "", "")
        Return bd
    End Function
    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDENUMERACION"
    End Function
    Public Sub Nuevo() Implements IApLineas.Nuevo

    End Sub
	Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
		Get
			Return "ENUMERACIONES"
		End Get
	End Property
	Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements IApLineas.EstableceApLin
		apLineas = ApLin
	End Sub
	Public Function ObtienePermisos() As zendaVex.Permisos Implements IApLineas.ObtienePermisos
		Dim p As zendaVex.Permisos

		' Loaded permissions are then narrowed so rows can never be added or deleted.
		p = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)
		p.Eliminar = False
		p.Nuevos = False
		Return p
	End Function
	Private Sub apLineas_Cargado() Handles apLineas.Cargado
		With apLineas.ContenedorL
			.btSeleccionar.IsVisible = False
			.btInvertir.IsVisible = False
		End With
	End Sub
	Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext

		Dim Accion As New List(Of zendaVex.Accion)
		Accion.Add(New zendaVex.Accion With {.idAccion = 1, .Descripcion = "GENERAR FICHEROS SELECCIONADOS"})
		With Me.apLineas.ContenedorL
			.cbAcciones.ItemsSource = Accion
			' Preselects the only action, so the user can run it without picking one.
			.beAcciones.EditValue = Accion.First.idAccion
		End With
		' Defaults to the previous calendar year, e.g. 2023 when run during 2024.
		teAño.EditValue = Now.Year - 1
	End Sub
	Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
		Get
			Return "Retribuciones cobradas en un año"
		End Get
	End Property
	Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements IApLineas.ObtieneRejilla
		Return gcTipo
	End Function
	Private Sub apLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apLineas.EjecutarAccion
		Try
			Select Case idAccion
				Case 1
					Dim año As Integer
					Dim idTiposPersonales As Integer()

					' An empty or non-numeric editor makes CInt throw; the Catch below shows the
					' message.
					año = CInt(teAño.EditValue)
					idTiposPersonales = gcTipo.ElementosSeleccionados.Cast(Of TipoPersonal).Select(Function(x) x.id).ToArray
					RetribucionesTotales(bd, año)
			End Select

		Catch ex As Exception
			DXMessageBox.Show(ex.Message, "Error")
		End Try
	End Sub
	Private Sub teAño_Validate(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs)
		' Accepts 2015 through 2099 inclusive.
		If CInt(e.Value) < 2015 Or CInt(e.Value) > 2099 Then
			e.IsValid = False
		Else
			e.IsValid = True
		End If
	End Sub
	Friend Shared Sub RetribucionesTotales(bd As bd.parlamentoEntities, Año As Integer)
		' Reuses a splash screen that is already open instead of showing a second one.
		If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of zendaVex.SplashScreenJalberen)(System.Windows.WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
        DXSplashScreen.SetState("Generando Resumen Retribuciones Anuales ...")
        Try
			' Only 2017, 2018 and 2019 have routines; any other year, such as 2020, does nothing
			' and the splash simply closes.
			Select Case Año
				Case 2017
					RetribucionesTotales2017(bd, Año)
				Case 2018
					RetribucionesTotales2018(bd, Año)
				Case 2019
					RetribucionesTotales2019(bd, Año)
			End Select

		Catch ex As Exception
			' Closes the splash before the message box, then rethrows with the original as inner
			' exception so the caller's handler also receives it.
			If DXSplashScreen.IsActive Then DXSplashScreen.Close()
			DXMessageBox.Show(ex.Message, "Error")
			Throw New Exception(ex.Message, ex)
        Finally
            ' The IsActive check avoids closing again after the Catch already did.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
		End Try
	End Sub
End Class
