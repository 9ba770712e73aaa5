' Lists courses in a grid and opens the single-course editor, either for a new course or for the
' row the user picks. The database context in bd is created only by ObtieneBD, so the grid
' loading, the permission lookup and the row handler all need that call to have run first, or bd
' is still Nothing. The grid gets a materialized list, and the screen reports a read-only state.
Option Explicit On
Option Strict On
Imports System.Windows.Controls
Imports bdParlamento
Imports zendaVex

''' <summary>
''' Lógica de interacción para uccursos.xaml
''' </summary>
Partial Public Class ucCursos
	Inherits zendaVex.tsUserControl
	Dim bd As parlamentoEntities

	Public Sub New()

	' Esta llamada es exigida por el diseñador.
		InitializeComponent()

	' Agregue cualquier inicialización después de la llamada a InitializeComponent().
	End Sub

	Private Sub Nuevo() Handles Me.BotonNuevoPulsado
		' Passes Nothing instead of an id, unlike the row handler, which passes the selected
		' IDCURSO.
		AbrirAP(New ucCurso(Nothing))
	End Sub

	Public Overrides Sub Cargado()
		ContenedorAplicacion.btNuevo.IsVisible = True
	End Sub

	Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As zendaVex.Comun.EstadosAplicacion
		' ToList runs the query at once, so the grid shows a snapshot of CURSOS taken at this
		' moment.
		gcCursos.ItemsSource = bd.CURSOS.ToList

		Return zendaVex.Comun.EstadosAplicacion.Lectura
	End Function

	Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

	End Sub

	Public Overrides Sub EstableceTitulo()
		docpanel.Caption = "Cursos"
	End Sub

	Public Overrides ReadOnly Property idRegistroAplicacionActual As String
		Get

			Return "Cursos"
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
		' This is the only place bd is assigned.
		bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Ninguno, "", "")
		Return bd
	End Function

	Public Overrides Function ObtienePermisos() As Permisos
		ObtienePermisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.dsc.idUsuario)
	End Function

	Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
		' Opening a row checks the AP.ADMINISTRADORES profile, not the AP.ADMINISTRATIVOS one from
		' ObtienePermisos; without Consultar on it nothing opens.
		Dim permisosAdministradores As Permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRADORES", Utilidades.dsc.idUsuario)
		If permisosAdministradores.Consultar Then
			Dim idCursos As Integer? = CType(gcCursos.CurrentItem, CURSOS).IDCURSO
			AbrirAP(New ucCurso(idCursos))
		End If

	End Sub
End Class
