Partial Class ucNomina
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Typed as ucNomina itself, so it can hold this control or another instance. Because it is
    ''' WithEvents, assigning a different instance moves any Handles clauses on it to that instance
    ''' and detaches them from the previous one.
    ''' </summary>
    Friend WithEvents Nomina As ucNomina

    Friend WithEvents contenido As System.Windows.Controls.Grid

    Friend WithEvents LayoutControl1 As DevExpress.Xpf.LayoutControl.LayoutControl

    Friend WithEvents lgDetalle As DevExpress.Xpf.LayoutControl.LayoutGroup

    Friend WithEvents TextEdit2 As DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents TextEdit3 As DevExpress.Xpf.Editors.TextEdit

    ''' <summary>
    ''' Public rather than Friend, so code outside the assembly can reach this button.
    ''' btEliminaIncidencia and btEliminaRetribucion are declared with the same wider access.
    ''' </summary>
    Public WithEvents btEliminaNominas As DevExpress.Xpf.Bars.BarButtonItem

    Friend WithEvents gcNominas As zendaVex.tsGridControl

    Friend WithEvents Nombre As DevExpress.Xpf.Grid.GridColumn

    Friend WithEvents NIF As DevExpress.Xpf.Grid.GridColumn

    Friend WithEvents FechaBaja As DevExpress.Xpf.Grid.GridColumn

    Friend WithEvents FechaAlta As DevExpress.Xpf.Grid.GridColumn

    Friend WithEvents TotalDevengado As DevExpress.Xpf.Grid.GridColumn

    Friend WithEvents TotalLiquido As DevExpress.Xpf.Grid.GridColumn

    Friend WithEvents OtrasDeducciones As DevExpress.Xpf.Grid.GridColumn

    Public WithEvents btEliminaIncidencia As DevExpress.Xpf.Bars.BarButtonItem

    ''' <summary>
    ''' Every WithEvents field keeps its Handles clauses attached to whatever object it currently
    ''' holds. Setting a field to Nothing therefore stops those handlers until a new object is
    ''' assigned.
    ''' </summary>
    Friend WithEvents gcIncidencias As zendaVex.tsGridControl

    Friend WithEvents tvIncidencias As DevExpress.Xpf.Grid.TableView

    Public WithEvents btEliminaRetribucion As DevExpress.Xpf.Bars.BarButtonItem

    Friend WithEvents tvOtrasRetribuciones As DevExpress.Xpf.Grid.TableView

    Friend WithEvents tiEnfermedades As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents tvEnfermedades As DevExpress.Xpf.Grid.TableView

End Class
