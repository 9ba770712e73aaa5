' Lets a host ApLineas screen pick "CAPITULO1" enumeration records and generate files for them,
' with this control supplying the data context, grid, title and permissions through IApLineas. The
' host must call EstableceApLin and ObtieneContexto before ObtienePermisos or
' EstableceDataContext, because both read the shared bd and apLineas fields. Choosing action 1 in
' the host's action list runs GenerarFicheros.
Imports DevExpress.Xpf.Grid
Imports zendaVex

Partial Public Class ucCapitulo1
	Inherits System.Windows.Controls.UserControl
	Implements IApLineas


	Private bd As bdParlamento.parlamentoEntities

	Public Sub New()
		InitializeComponent()
	End Sub

	Private WithEvents apLineas As ApLineas

	Private ElementosSeleccionados As New SelectionHelper(Of Integer)
	Private _Tipo As String


	ReadOnly Property NombreTablaBase() As String Implements IApLineas.NombreTablaBase
		Get
			Return "ENUMERACIONES"
		End Get
	End Property

	Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext _
		Implements IApLineas.ObtieneContexto
		' Builds a new context on the first database in dcn with logging off, and keeps it in bd
		' for the other methods.
		bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Nada, "", "")
		Return bd

	End Function

	Public Function ObtieneCampoIndice() As String _
		Implements IApLineas.ObtieneCampoIndice

		Return "IDENUMERACION"

	End Function

	Public Sub Nuevo() Implements IApLineas.Nuevo
	End Sub

	Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
		apLineas = ApLin
	End Sub

	Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos

		' Starts from the stored "AP.ADMINISTRATIVOS" permissions for the current user, then
		' always turns off delete and new.
		Dim permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)
		permisos.Eliminar = False
		permisos.Nuevos = False
		Return permisos

	End Function

	Private Sub apLineas_Cargado() Handles apLineas.Cargado


		lgFiltro.Header = "Capítulo 1: "
		' The select and invert buttons are hidden because EstableceDataContext already selects
		' every row.
		apLineas.ContenedorL.btSeleccionar.IsVisible = False
		apLineas.ContenedorL.btInvertir.IsVisible = False

	End Sub

	Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) _
		Implements IApLineas.EstableceDataContext


		Dim acciones As New List(Of Accion)

		acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR FICHEROS SELECCIONADOS"})
		apLineas.ContenedorL.cbAcciones.ItemsSource = acciones
		' Preselects the only action so it can run without picking it first.
		apLineas.ContenedorL.beAcciones.EditValue = acciones(0).idAccion

		Dim itemsTodos As List(Of bdParlamento.ENUMERACIONES) = bd.ENUMERACIONES.Where(Function(x) x.GRUPOSENUMERACIONES.GRUPO = "CAPITULO1").ToList
		gc.ItemsSource = itemsTodos
		' Every CAPITULO1 record starts selected.
		gc.SelectAll()

		Dim directorioActual = My.Settings.UltimaRuta
		' If the saved path no longer exists, the output folder falls back to My Documents.
		If Not IO.Directory.Exists(directorioActual) Then
			directorioActual = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
		End If

		beDirectorioManual.EditValue = directorioActual

		Dim items = From enumeracion In
								bd.ENUMERACIONES
								Order By
										enumeracion.DESCRIPCION

		Dim itemsTipos = items.Where(Function(x) x.GRUPOSENUMERACIONES.GRUPO = "TIPCUEN").ToList

		' The year box defaults to the current year.
		teAño.EditValue = DateTime.Now.Year

	End Sub


	Public ReadOnly Property Titulo() As String Implements IApLineas.Titulo
		Get

			Return "Generacion Ficheros Capítulo 1"
		End Get
	End Property

	Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
		Return gc
	End Function

    Private Sub apLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apLineas.EjecutarAccion

        ' Any idAccion other than 1 does nothing.
        Select Case idAccion
            Case 1
                GenerarFicheros()


        End Select
    End Sub


End Class
