// Stand-ins for the event arguments and cell data objects of DevExpress.Xpf.Grid (v23.2) that the
// program handles: RowEventArgs, CellValueChangedEventArgs, InitNewRowEventArgs,
// GridColumnDataEventArgs, GridSelectionChangedEventArgs, CustomSummaryEventArgs,
// CustomSummaryExistEventArgs, ShowingGroupFooterEventArgs, RowData, GridColumnData, GridCellData,
// EditGridCellData.
using System;
using System.ComponentModel;
using System.Windows;

namespace DevExpress.Xpf.Grid
{
    /// <summary>Stand-in for DevExpress.Xpf.Grid.RowEventArgs.</summary>
    public class RowEventArgs : RoutedEventArgs
    {
        public RowEventArgs(int rowHandle, object row) { RowHandle = rowHandle; Row = row; }
        public int RowHandle { get; }
        public object Row { get; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Grid.CellValueChangedEventArgs (also used by CellValueChanging).</summary>
    public class CellValueChangedEventArgs : RowEventArgs
    {
        public CellValueChangedEventArgs(int rowHandle, object row, GridColumn column, object value, object oldValue) : base(rowHandle, row)
        { Column = column; Value = value; OldValue = oldValue; }
        public GridColumn Column { get; }
        public object Value { get; }
        public object OldValue { get; }
    }

    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);

    /// <summary>Stand-in for DevExpress.Xpf.Grid.InitNewRowEventArgs.</summary>
    public class InitNewRowEventArgs : RoutedEventArgs
    {
        public InitNewRowEventArgs(int rowHandle) { RowHandle = rowHandle; }
        public int RowHandle { get; }
    }

    public delegate void InitNewRowEventHandler(object sender, InitNewRowEventArgs e);

    /// <summary>Stand-in for DevExpress.Xpf.Grid.GridColumnDataEventArgs (CustomUnboundColumnData): get or set an unbound cell.</summary>
    public class GridColumnDataEventArgs : EventArgs
    {
        public GridColumnDataEventArgs(GridControl source, GridColumn column, int listSourceRowIndex, bool isGetData, object value)
        { Source = source; Column = column; ListSourceRowIndex = listSourceRowIndex; IsGetData = isGetData; Value = value; }
        public GridControl Source { get; }
        public GridColumn Column { get; }
        public int ListSourceRowIndex { get; }
        public bool IsGetData { get; }
        public bool IsSetData => !IsGetData;
        public object Value { get; set; }

        /// <summary>A bound field of the row behind this cell.</summary>
        public object GetListSourceFieldValue(string fieldName) => Source?.GetListSourceRowCellValue(ListSourceRowIndex, fieldName);
    }

    public delegate void GridColumnDataEventHandler(object sender, GridColumnDataEventArgs e);

    /// <summary>Stand-in for DevExpress.Xpf.Grid.GridSelectionChangedEventArgs.</summary>
    public class GridSelectionChangedEventArgs : RoutedEventArgs
    {
        public GridSelectionChangedEventArgs(CollectionChangeAction action, int controllerRow) { Action = action; ControllerRow = controllerRow; }
        public CollectionChangeAction Action { get; }
        public int ControllerRow { get; }
    }

    public delegate void GridSelectionChangedEventHandler(object sender, GridSelectionChangedEventArgs e);

    /// <summary>Stand-in for DevExpress.Xpf.Grid.CustomSummaryEventArgs.</summary>
    public class CustomSummaryEventArgs : EventArgs
    {
        public CustomSummaryEventArgs(GridSummaryItem item, CustomSummaryProcess process, int rowHandle, object row, object fieldValue, object totalValue)
        { Item = item; SummaryProcess = process; RowHandle = rowHandle; Row = row; FieldValue = fieldValue; TotalValue = totalValue; }
        public GridSummaryItem Item { get; }
        public CustomSummaryProcess SummaryProcess { get; }
        public int RowHandle { get; }
        public object Row { get; }
        public object FieldValue { get; }
        public object TotalValue { get; set; }
        /// <summary>
        /// This stub always reports a total summary (IsTotalSummary true, IsGroupSummary false,
        /// GroupLevel -1), whereas in DevExpress these properties tell whether the value being
        /// calculated is a total or a group summary, so a handler's group-summary branch never runs
        /// against this stub.
        /// </summary>
        public bool IsTotalSummary => true;
        public bool IsGroupSummary => false;
        public int GroupLevel => -1;
    }

    public delegate void CustomSummaryEventHandler(object sender, CustomSummaryEventArgs e);

    /// <summary>Stand-in for DevExpress.Xpf.Grid.CustomSummaryExistEventArgs.</summary>
    public class CustomSummaryExistEventArgs : EventArgs
    {
        public CustomSummaryExistEventArgs(GridSummaryItem item, int groupLevel) { Item = item; GroupLevel = groupLevel; }
        public GridSummaryItem Item { get; }
        public int GroupLevel { get; }
        public bool IsTotalSummary => GroupLevel < 0;
        public bool IsGroupSummary => GroupLevel >= 0;
        public bool Exists { get; set; } = true;
    }

    public delegate void CustomSummaryExistEventHandler(object sender, CustomSummaryExistEventArgs e);

    /// <summary>Stand-in for DevExpress.Xpf.Grid.ShowingGroupFooterEventArgs.</summary>
    public class ShowingGroupFooterEventArgs : RoutedEventArgs
    {
        public ShowingGroupFooterEventArgs(int rowHandle, int level) { RowHandle = rowHandle; Level = level; }
        public int RowHandle { get; }
        public int Level { get; }
        public bool Allow { get; set; } = true;
    }

    public delegate void ShowingGroupFooterEventHandler(object sender, ShowingGroupFooterEventArgs e);

    /// <summary>Stand-in for DevExpress.Xpf.Grid.RowData: a row as cell templates see it.</summary>
    public class RowData : DependencyObject
    {
        public static readonly DependencyProperty RowProperty = DependencyProperty.Register("Row", typeof(object), typeof(RowData));
        public object Row { get => GetValue(RowProperty); set => SetValue(RowProperty, value); }
        public int RowHandle { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Grid.GridColumnData: a column and a value.</summary>
    public class GridColumnData : DependencyObject
    {
        public static readonly DependencyProperty ColumnProperty = DependencyProperty.Register("Column", typeof(ColumnBase), typeof(GridColumnData));
        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register("Value", typeof(object), typeof(GridColumnData));
        public ColumnBase Column { get => (ColumnBase)GetValue(ColumnProperty); set => SetValue(ColumnProperty, value); }
        public object Value { get => GetValue(ValueProperty); set => SetValue(ValueProperty, value); }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Grid.GridCellData: a cell (column, value and its row).</summary>
    public class GridCellData : GridColumnData
    {
        public static readonly DependencyProperty RowDataProperty = DependencyProperty.Register("RowData", typeof(RowData), typeof(GridCellData));
        public RowData RowData { get => (RowData)GetValue(RowDataProperty); set => SetValue(RowDataProperty, value); }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Grid.EditGridCellData: a cell being shown or edited.</summary>
    public class EditGridCellData : GridCellData
    {
        public EditGridCellData() { }
        public EditGridCellData(ColumnBase column, int rowHandle, object row, object value)
        {
            Column = column; Value = value;
            RowData = new RowData { Row = row, RowHandle = rowHandle };
        }
    }
}
