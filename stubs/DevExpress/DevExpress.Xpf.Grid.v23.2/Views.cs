// Stand-ins for DevExpress.Xpf.Grid (v23.2) views: DataViewBase, GridViewBase, TableView and
// RowControl (the row element that XAML styles target). The view keeps the focused row and raises
// CellValueChanged/InitNewRow when its grid changes or adds a row; ExportToXlsx writes the grid's
// visible columns to a plain .xlsx (System.IO.Packaging). The view itself draws nothing: its grid
// is drawn as a DataGrid (GridControl.cs), read-only while AllowEditing is off; CommitEditing also
// ends the edit in progress there.
using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.IO.Packaging;
using System.Linq;
using System.Security;
using System.Text;
using System.Windows;
using System.Windows.Controls;

namespace DevExpress.Xpf.Grid
{
    /// <summary>Stand-in for DevExpress.Xpf.Grid.DataViewBase.</summary>
    public class DataViewBase : Control
    {
        public static readonly DependencyProperty FocusedRowHandleProperty = DependencyProperty.Register("FocusedRowHandle", typeof(int), typeof(DataViewBase),
            new FrameworkPropertyMetadata(GridControl.InvalidRowHandle, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((DataViewBase)d).OnFocusedRowHandleChanged((int)e.NewValue)));
        public static readonly DependencyProperty AllowEditingProperty = DependencyProperty.Register("AllowEditing", typeof(bool), typeof(DataViewBase), new PropertyMetadata(true));

        public GridControl Grid { get; internal set; }
        public GridControl DataControl => Grid;
        public int FocusedRowHandle { get => (int)GetValue(FocusedRowHandleProperty); set => SetValue(FocusedRowHandleProperty, value); }
        public bool AllowEditing { get => (bool)GetValue(AllowEditingProperty); set => SetValue(AllowEditingProperty, value); }

        /// <summary>The search box of the search panel; this stand-in shows none.</summary>
        public Control SearchControl => null;
        public bool PrintSelectedRowsOnly { get; set; }

        protected virtual void OnFocusedRowHandleChanged(int rowHandle)
        {
            if (Grid == null) return;
            if (rowHandle == GridControl.NewItemRowHandle && Grid.GetRow(rowHandle) == null) Grid.CreateNewRow();
            Grid.CurrentItem = Grid.GetRow(rowHandle);
        }

        /// <summary>Ends the edit in progress: the cell edited in the drawn grid is written and a pending new row is added to the rows.</summary>
        public bool CommitEditing() => CommitEditing(false, false);
        /// <summary>
        /// Both arguments are ignored and the result is always true; in DevExpress the result is
        /// false when the edit could not be committed, for example when validation fails.
        /// </summary>
        public bool CommitEditing(bool forceCommit, bool cleanupEditor)
        {
            Grid?.CommitShownEdit();
            Grid?.CommitNewRow();
            return true;
        }

        /// <summary>Moves the current column to the next visible column (to the next row after the last).</summary>
        public void MoveNextCell()
        {
            if (Grid == null) return;
            var cols = Grid.Columns.Where(c => c.Visible).ToList();
            if (cols.Count == 0) return;
            int i = cols.IndexOf(Grid.CurrentColumn);
            if (i >= 0 && i < cols.Count - 1) Grid.CurrentColumn = cols[i + 1];
            else
            {
                Grid.CurrentColumn = cols[0];
                if (FocusedRowHandle >= 0 && FocusedRowHandle < Grid.VisibleRowCount - 1) FocusedRowHandle++;
            }
        }

        public void DeleteRow(int rowHandle) => Grid?.DeleteRow(rowHandle);

        /// <summary>Starts a new row at the new-item row (raising InitNewRow).</summary>
        public void AddNewRow() => FocusedRowHandle = GridControl.NewItemRowHandle;

        /// <summary>Writes the visible columns (headers, then one line per row; only the selected rows when PrintSelectedRowsOnly) to an .xlsx file.</summary>
        public void ExportToXlsx(string filePath)
        {
            if (Grid == null) return;
            var cols = Grid.Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex < 0 ? int.MaxValue : c.VisibleIndex).ToList();
            var handles = PrintSelectedRowsOnly && Grid.SelectedItems.Count > 0 ? Grid.GetSelectedRowHandles() : Enumerable.Range(0, Grid.VisibleRowCount).ToArray();
            var sb = new StringBuilder("<?xml version=\"1.0\" encoding=\"UTF-8\" standalone=\"yes\"?><worksheet xmlns=\"http://schemas.openxmlformats.org/spreadsheetml/2006/main\"><sheetData>");
            sb.Append("<row>");
            foreach (var c in cols) AppendCell(sb, c.Header ?? c.FieldName);
            sb.Append("</row>");
            foreach (var h in handles)
            {
                sb.Append("<row>");
                foreach (var c in cols) AppendCell(sb, Grid.GetCellValue(h, c));
                sb.Append("</row>");
            }
            sb.Append("</sheetData></worksheet>");
            if (File.Exists(filePath)) File.Delete(filePath);
            using (var pkg = Package.Open(filePath, FileMode.Create))
            {
                const string main = "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml";
                const string ws = "application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml";
                var wb = pkg.CreatePart(new Uri("/xl/workbook.xml", UriKind.Relative), main);
                var sheet = pkg.CreatePart(new Uri("/xl/worksheets/sheet1.xml", UriKind.Relative), ws);
                pkg.CreateRelationship(wb.Uri, TargetMode.Internal, "http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument");
                var rel = wb.CreateRelationship(new Uri("worksheets/sheet1.xml", UriKind.Relative), TargetMode.Internal, "http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet");
                Write(wb, "<?xml version=\"1.0\" encoding=\"UTF-8\" standalone=\"yes\"?><workbook xmlns=\"http://schemas.openxmlformats.org/spreadsheetml/2006/main\" xmlns:r=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships\"><sheets><sheet name=\"Hoja1\" sheetId=\"1\" r:id=\"" + rel.Id + "\"/></sheets></workbook>");
                Write(sheet, sb.ToString());
            }
        }

        private static void AppendCell(StringBuilder sb, object v)
        {
            if (v == null || v == DBNull.Value) { sb.Append("<c/>"); return; }
            if (v is bool || v is string || v is char || v is DateTime || !(v is IConvertible))
            {
                var text = v is DateTime d ? d.ToString(d.TimeOfDay == TimeSpan.Zero ? "d" : "g", CultureInfo.CurrentCulture) : Convert.ToString(v, CultureInfo.CurrentCulture);
                sb.Append("<c t=\"inlineStr\"><is><t>").Append(SecurityElement.Escape(text)).Append("</t></is></c>");
            }
            else sb.Append("<c><v>").Append(Convert.ToString(v, CultureInfo.InvariantCulture)).Append("</v></c>");
        }

        private static void Write(PackagePart part, string xml)
        {
            using (var s = part.GetStream(FileMode.Create))
            {
                var b = new UTF8Encoding(false).GetBytes(xml);
                s.Write(b, 0, b.Length);
            }
        }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Grid.GridViewBase: the cell and new-row events.</summary>
    public class GridViewBase : DataViewBase
    {
        public event CellValueChangedEventHandler CellValueChanged;
        public event CellValueChangedEventHandler CellValueChanging;
        public event InitNewRowEventHandler InitNewRow;

        internal void RaiseCellValueChanged(CellValueChangedEventArgs e) => CellValueChanged?.Invoke(this, e);
        internal void RaiseCellValueChanging(CellValueChangedEventArgs e) => CellValueChanging?.Invoke(this, e);
        internal void RaiseInitNewRow(InitNewRowEventArgs e) => InitNewRow?.Invoke(this, e);

        /// <summary>
        /// These view options are plain properties that the stub only stores and never reads. In
        /// DevExpress they are dependency properties that change how the view looks and behaves, so
        /// here a value set from XAML has no effect, and a binding or a style setter aimed at one
        /// of them fails because WPF needs a dependency property as a binding target.
        /// </summary>
        public bool ShowGroupPanel { get; set; } = true;
        public bool ShowTotalSummary { get; set; }
        public bool ShowFixedTotalSummary { get; set; }
        public bool AllowColumnMoving { get; set; } = true;
        public bool AllowColumnFiltering { get; set; } = true;
        public bool AllowFilterEditor { get; set; } = true;
        public bool AllowMoveColumnToDropArea { get; set; } = true;
        public bool AllowSorting { get; set; } = true;
        public bool AllowGrouping { get; set; } = true;
        public bool AllowCascadeUpdate { get; set; }
        public bool AllowSearchPanel { get; set; } = true;
        public bool AllowRowFilterMenu { get; set; } = true;
        public bool AllowFixedColumnMenu { get; set; }
        public bool AllowPerPixelScrolling { get; set; }
        public bool ShowGroupedColumns { get; set; }
        public bool ShowColumnHeaders { get; set; } = true;
        public bool ShowFilterPanel { get; set; }
        public ShowFilterPanelMode ShowFilterPanelMode { get; set; }
        public ShowSearchPanelMode ShowSearchPanelMode { get; set; }
        public bool ShowSearchPanelMRUButton { get; set; }
        public bool ShowSearchPanelFindButton { get; set; }
        public bool ShowSearchPanelCloseButton { get; set; }
        public bool ShowSearchPanelClearButton { get; set; }
        public bool ShowColumnFilterPopupListBox { get; set; }
        public bool ColumnFilterPopupShowChooseColumnButton { get; set; } = true;
        public bool UseDefaultFilterEditor { get; set; } = true;
        public bool FadeSelectionOnLostFocus { get; set; } = true;
        public bool IsRowCellMenuEnabled { get; set; } = true;
        public bool EnableImmediatePosting { get; set; }
        public bool? IsSynchronizedWithCurrentItem { get; set; }
        public GridViewNavigationStyle NavigationStyle { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Grid.TableView.</summary>
    public class TableView : GridViewBase
    {
        public event ShowingGroupFooterEventHandler ShowingGroupFooter;
        internal void RaiseShowingGroupFooter(ShowingGroupFooterEventArgs e) => ShowingGroupFooter?.Invoke(this, e);

        /// <summary>
        /// As with the view options above, these table options are only stored and never read;
        /// RowStyle in particular is never applied to any row here.
        /// </summary>
        public bool AutoWidth { get; set; }
        public bool ShowIndicator { get; set; } = true;
        public bool ShowCheckBoxSelectorColumn { get; set; }
        public bool ShowHorizontalLines { get; set; } = true;
        public bool ShowVerticalLines { get; set; } = true;
        public bool ShowAutoFilterRow { get; set; }
        public bool ShowCriteriaInAutoFilterRow { get; set; }
        public bool ShowGroupFooters { get; set; }
        public bool AlwaysShowEditor { get; set; }
        public bool AllowResizing { get; set; } = true;
        public bool AllowBestFitting { get; set; } = true;
        public NewItemRowPosition NewItemRowPosition { get; set; }
        public GroupSummaryDisplayMode GroupSummaryDisplayMode { get; set; }
        public ScrollBarVisibility VerticalScrollbarVisibility { get; set; } = ScrollBarVisibility.Auto;
        public double FixedLineWidth { get; set; }
        public Style RowStyle { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Grid.RowControl: the row element that a TableView.RowStyle targets.</summary>
    public class RowControl : Control { }
}
