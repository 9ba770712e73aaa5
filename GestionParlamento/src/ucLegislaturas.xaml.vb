Imports System.Windows
Imports bdParlamento
Imports ListadosParlamento
Imports DevExpress.Xpf.Grid

Partial Public Class ucLegislaturas
    Implements zendaVex.IApLineas
    Dim bd As parlamentoEntities
    Public ReadOnly Property Titulo As String Implements zendaVex.IApLineas.Titulo
        Get
            Return "Legislaturas"
        End Get
    End Property

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements zendaVex.IApLineas.EstableceDataContext
        Try
            ' The newest legislature by start date comes first. The same query goes back to the
            ' caller through the ByRef DataContext and feeds the grid. Errors are shown in a
            ' message box rather than rethrown.
            Dim aplActualizador = From l In bd.LEGISLATURAS
                                  Select l
                                  Order By l.FECHAINICIO Descending
            DataContext = aplActualizador
            gc.ItemsSource = aplActualizador
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApLineas.NombreTablaBase
        Get
            Return "LEGISLATURAS"
        End Get
    End Property

    Public Sub Nuevo() Implements zendaVex.IApLineas.Nuevo
        Dim controlVisor As New ucLegislatura

        Dim Owner As dxwInicio = Window.GetWindow(Me)
        ' Nothing in the id position opens the editor with no existing legislature, for a new
        ' record.
        Comun.AbrirUcCL(controlVisor, Owner.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Private WithEvents ApLineas As zendaVex.ApLineas

    Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements zendaVex.IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApLineas.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos.Item(0), NivelLogs.Errores, "", "")
        Return bd
    End Function
    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApLineas.ObtienePermisos
        ' Permissions are looked up under the "AP.ADMINISTRATIVOS" key for the user id held in
        ' ApLineas.dsc.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
    End Function
    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements zendaVex.IApLineas.ObtieneRejilla
        Return gc
    End Function
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' Reads the id from the first selected item, so at least one row must be selected.
        Dim idlegislatura As Integer = gc.SelectedItems.Item(0).idLegislatura
        Dim controlVisor As New ucLegislatura
        Dim Owner As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(controlVisor, Owner.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idlegislatura, True)
    End Sub

    Public Function ObtieneCampoIndice() As String Implements zendaVex.IApLineas.ObtieneCampoIndice
        Return "IDLEGISLATURA"
    End Function
End Class
