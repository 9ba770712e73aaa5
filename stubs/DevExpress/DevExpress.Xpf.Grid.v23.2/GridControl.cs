// Stand-in for DevExpress.Xpf.Grid.GridControl (v23.2): rows come from ItemsSource in list order (row
// handle = list index = visible index; no sorting or grouping is done); cells are read and written
// through the row's properties (dotted paths allowed) or, for unbound columns, through
// CustomUnboundColumnData; SetCellValue raises the view's CellValueChanged when the value changes;
// selection raises SelectionChanged; layouts are saved/restored as a small XML of column settings.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Xml.Linq;

namespace DevExpress.Xpf.Grid
{
    /// <summary>Stand-in for DevExpress.Xpf.Grid.GridControl.</summary>
    [ContentProperty("Columns")]
    public class GridControl : Control
    {
        public const int InvalidRowHandle = int.MinValue;
        public const int NewItemRowHandle = int.MinValue + 1;
        public const int AutoFilterRowHandle = int.MinValue + 2;

        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register("ItemsSource", typeof(object), typeof(GridControl),
            new PropertyMetadata(null, (d, e) => ((GridControl)d).OnItemsSourceChanged()));
        public static readonly DependencyProperty CurrentItemProperty = DependencyProperty.Register("CurrentItem", typeof(object), typeof(GridControl),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.Register("SelectedItem", typeof(object), typeof(GridControl),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public static readonly DependencyProperty CurrentColumnProperty = DependencyProperty.Register("CurrentColumn", typeof(GridColumn), typeof(GridControl));
        public static readonly DependencyProperty ViewProperty = DependencyProperty.Register("View", typeof(DataViewBase), typeof(GridControl),
            new PropertyMetadata(null, (d, e) => { if (e.OldValue is DataViewBase o) o.Grid = null; if (e.NewValue is DataViewBase n) n.Grid = (GridControl)d; }));

        private IList cachedRows;
        private object newRow;
        private readonly Dictionary<Tuple<object, string>, object> unboundValues = new Dictionary<Tuple<object, string>, object>();
        private readonly Dictionary<GridSummaryItem, object> totals = new Dictionary<GridSummaryItem, object>();
        private IList selectedItems = new ObservableCollection<object>();

        public GridControl()
        {
            View = new TableView();
        }

        public object ItemsSource { get => GetValue(ItemsSourceProperty); set => SetValue(ItemsSourceProperty, value); }
        public object CurrentItem { get => GetValue(CurrentItemProperty); set => SetValue(CurrentItemProperty, value); }
        public object SelectedItem { get => GetValue(SelectedItemProperty); set => SetValue(SelectedItemProperty, value); }
        public GridColumn CurrentColumn { get => (GridColumn)GetValue(CurrentColumnProperty); set => SetValue(CurrentColumnProperty, value); }
        public DataViewBase View { get => (DataViewBase)GetValue(ViewProperty); set => SetValue(ViewProperty, value); }

        public GridColumnCollection Columns { get; } = new GridColumnCollection();
        public GridSummaryItemCollection TotalSummary { get; } = new GridSummaryItemCollection();
        public GridSummaryItemCollection GroupSummary { get; } = new GridSummaryItemCollection();

        public AutoGenerateColumnsMode AutoGenerateColumns { get; set; }
        public MultiSelectMode SelectionMode { get; set; }
        public bool AutoExpandAllGroups { get; set; }
        public bool ShowBorder { get; set; } = true;
        public bool EnableSmartColumnsGeneration { get; set; }
        public bool AllowLiveDataShaping { get; set; }
        public bool ShowLoadingPanel { get; set; }

        /// <summary>The selected rows; setting it replaces the selection.</summary>
        public IList SelectedItems
        {
            get => selectedItems;
            set { selectedItems = value ?? new ObservableCollection<object>(); RaiseSelectionChanged(CollectionChangeAction.Refresh, InvalidRowHandle); }
        }

        public event GridColumnDataEventHandler CustomUnboundColumnData;
        public event CustomSummaryEventHandler CustomSummary;
        public event CustomSummaryExistEventHandler CustomSummaryExists;
        public event GridSelectionChangedEventHandler SelectionChanged;
        public event EventHandler ItemsSourceChanged;

        #region rows
        /// <summary>The rows: the ItemsSource list itself, or a snapshot of a non-list source.</summary>
        protected IList Rows
        {
            get
            {
                if (cachedRows != null) return cachedRows;
                var src = ItemsSource;
                if (src is IListSource ls) src = ls.GetList();
                if (src is IList l) return l;
                cachedRows = src is IEnumerable e ? e.Cast<object>().ToList() : new List<object>();
                return cachedRows;
            }
        }

        public int VisibleRowCount => Rows.Count;

        public object GetRow(int rowHandle)
        {
            if (rowHandle == NewItemRowHandle) return newRow;
            var rows = Rows;
            return rowHandle >= 0 && rowHandle < rows.Count ? rows[rowHandle] : null;
        }

        public object GetFocusedRow() => View == null ? CurrentItem : GetRow(View.FocusedRowHandle);
        public int GetRowHandleByVisibleIndex(int visibleIndex) => visibleIndex >= 0 && visibleIndex < Rows.Count ? visibleIndex : InvalidRowHandle;
        public int GetRowHandleByListIndex(int listIndex) => listIndex >= 0 && listIndex < Rows.Count ? listIndex : InvalidRowHandle;
        public int GetListIndexByRowHandle(int rowHandle) => rowHandle >= 0 && rowHandle < Rows.Count ? rowHandle : -1;
        public int GetRowVisibleIndexByHandle(int rowHandle) => GetListIndexByRowHandle(rowHandle);
        public int GetRowHandleByItem(object item) => item == null ? InvalidRowHandle : IndexOfRow(item);

        /// <summary>Group rows have negative handles; this stand-in makes none.</summary>
        public bool IsGroupRowHandle(int rowHandle) => rowHandle < 0 && rowHandle != NewItemRowHandle && rowHandle != InvalidRowHandle && rowHandle != AutoFilterRowHandle;
        public bool IsGroupRowExpanded(int rowHandle) => false;
        public int GetRowLevelByRowHandle(int rowHandle) => 0;

        private int IndexOfRow(object row)
        {
            var rows = Rows;
            for (int i = 0; i < rows.Count; i++) if (ReferenceEquals(rows[i], row) || Equals(rows[i], row)) return i;
            return InvalidRowHandle;
        }

        /// <summary>Forgets the snapshot of a non-list source and reads it again.</summary>
        public void RefreshData()
        {
            cachedRows = null;
        }

        protected virtual void OnItemsSourceChanged()
        {
            cachedRows = null; newRow = null;
            unboundValues.Clear();
            selectedItems = new ObservableCollection<object>();
            if (AutoGenerateColumns != AutoGenerateColumnsMode.None) GenerateColumns();
            ItemsSourceChanged?.Invoke(this, EventArgs.Empty);
        }

        private Type ItemType()
        {
            var src = ItemsSource is IListSource ls ? ls.GetList() : ItemsSource;
            if (src == null) return null;
            var gen = src.GetType().GetInterfaces().Concat(new[] { src.GetType() })
                .FirstOrDefault(t => t.IsGenericType && t.GetGenericTypeDefinition() == typeof(IEnumerable<>));
            var t0 = gen?.GetGenericArguments()[0];
            if (t0 != null && t0 != typeof(object)) return t0;
            var first = Rows.Count > 0 ? Rows[0] : null;
            return first?.GetType();
        }

        private void GenerateColumns()
        {
            var t = ItemType();
            if (t == null) return;
            if (AutoGenerateColumns == AutoGenerateColumnsMode.RemoveOld) Columns.Clear();
            if (AutoGenerateColumns == AutoGenerateColumnsMode.KeepOld && Columns.Count > 0) return;
            foreach (PropertyDescriptor p in TypeDescriptor.GetProperties(t))
                if (Columns[p.Name] == null) Columns.Add(new GridColumn { FieldName = p.Name, Header = p.DisplayName });
        }
        #endregion

        #region cells
        internal static object GetPath(object row, string path)
        {
            if (row == null || string.IsNullOrEmpty(path)) return null;
            object o = row;
            foreach (var part in path.Split('.'))
            {
                if (o == null) return null;
                var p = TypeDescriptor.GetProperties(o).Find(part, true);
                if (p == null) return null;
                o = p.GetValue(o);
            }
            return o;
        }

        internal static void SetPath(object row, string path, object value)
        {
            if (row == null || string.IsNullOrEmpty(path)) return;
            var parts = path.Split('.');
            object o = row;
            for (int i = 0; i < parts.Length - 1 && o != null; i++) o = GetPath(o, parts[i]);
            if (o == null) return;
            var p = TypeDescriptor.GetProperties(o).Find(parts[parts.Length - 1], true);
            if (p == null || p.IsReadOnly) return;
            p.SetValue(o, ConvertTo(value, p.PropertyType));
        }

        /// <summary>Converts a cell value to the property type; empty text and null become null or the type's default.</summary>
        internal static object ConvertTo(object value, Type type)
        {
            var under = Nullable.GetUnderlyingType(type) ?? type;
            if (value == null || value == DBNull.Value || (value is string s0 && s0.Length == 0 && under != typeof(string)))
                return type.IsValueType && Nullable.GetUnderlyingType(type) == null ? Activator.CreateInstance(type) : null;
            if (under.IsInstanceOfType(value)) return value;
            if (under.IsEnum) return value is string es ? Enum.Parse(under, es) : Enum.ToObject(under, value);
            if (value is IConvertible) return System.Convert.ChangeType(value, under, CultureInfo.CurrentCulture);
            return value;
        }

        private GridColumn ColumnOf(string fieldName) => Columns[fieldName];

        /// <summary>The value of a field of the row at a list index (bound fields only).</summary>
        public object GetListSourceRowCellValue(int listSourceRowIndex, string fieldName) => GetPath(GetRow(listSourceRowIndex), fieldName);

        public object GetCellValue(int rowHandle, GridColumn column) => column == null ? null : GetCellValue(rowHandle, column.FieldName, column);
        public object GetCellValue(int rowHandle, string fieldName) => GetCellValue(rowHandle, fieldName, ColumnOf(fieldName));

        private object GetCellValue(int rowHandle, string fieldName, GridColumn column)
        {
            var row = GetRow(rowHandle);
            if (row == null) return null;
            if (column != null && column.IsUnbound)
            {
                unboundValues.TryGetValue(Tuple.Create(row, fieldName), out var stored);
                var e = new GridColumnDataEventArgs(this, column, rowHandle, true, stored);
                CustomUnboundColumnData?.Invoke(this, e);
                return e.Value;
            }
            return GetPath(row, fieldName);
        }

        public void SetCellValue(int rowHandle, GridColumn column, object value) { if (column != null) SetCellValue(rowHandle, column.FieldName, column, value); }
        public void SetCellValue(int rowHandle, string fieldName, object value) => SetCellValue(rowHandle, fieldName, ColumnOf(fieldName), value);

        private void SetCellValue(int rowHandle, string fieldName, GridColumn column, object value)
        {
            if (rowHandle == NewItemRowHandle && newRow == null) CreateNewRow();
            var row = GetRow(rowHandle);
            if (row == null) return;
            var old = GetCellValue(rowHandle, fieldName, column);
            if (column != null && column.IsUnbound)
            {
                unboundValues[Tuple.Create(row, fieldName)] = value;
                CustomUnboundColumnData?.Invoke(this, new GridColumnDataEventArgs(this, column, rowHandle, false, value));
            }
            else SetPath(row, fieldName, value);
            var now = GetCellValue(rowHandle, fieldName, column);
            if (!Equals(old, now))
                (View as GridViewBase)?.RaiseCellValueChanged(new CellValueChangedEventArgs(rowHandle, row, column, now, old));
        }
        #endregion

        #region new rows
        /// <summary>Makes the pending new row (an instance of the rows' type) and raises InitNewRow.</summary>
        internal object CreateNewRow()
        {
            var t = ItemType();
            if (t == null || t.IsAbstract || t.GetConstructor(Type.EmptyTypes) == null) return null;
            newRow = Activator.CreateInstance(t);
            (View as GridViewBase)?.RaiseInitNewRow(new InitNewRowEventArgs(NewItemRowHandle));
            return newRow;
        }

        /// <summary>Adds the pending new row to the source list; true when there was one.</summary>
        internal bool CommitNewRow()
        {
            if (newRow == null) return false;
            var row = newRow;
            newRow = null;
            if (Rows is IList l && !l.IsReadOnly && !l.IsFixedSize) l.Add(row);
            else cachedRows?.Add(row);
            CurrentItem = row;
            return true;
        }

        internal bool DeleteRow(int rowHandle)
        {
            var row = GetRow(rowHandle);
            if (row == null) return false;
            if (rowHandle == NewItemRowHandle) { newRow = null; return true; }
            var rows = Rows;
            if (rows.IsReadOnly || rows.IsFixedSize) return false;
            rows.Remove(row);
            selectedItems.Remove(row);
            return true;
        }
        #endregion

        #region selection
        public int[] GetSelectedRowHandles() => selectedItems.Cast<object>().Select(IndexOfRow).Where(h => h != InvalidRowHandle).ToArray();

        public void SelectItem(int rowHandle)
        {
            var row = GetRow(rowHandle);
            if (row == null || selectedItems.Contains(row)) return;
            selectedItems.Add(row);
            RaiseSelectionChanged(CollectionChangeAction.Add, rowHandle);
        }

        public void UnselectItem(int rowHandle)
        {
            var row = GetRow(rowHandle);
            if (row == null || !selectedItems.Contains(row)) return;
            selectedItems.Remove(row);
            RaiseSelectionChanged(CollectionChangeAction.Remove, rowHandle);
        }

        public void SelectAll()
        {
            selectedItems.Clear();
            foreach (var r in Rows) selectedItems.Add(r);
            RaiseSelectionChanged(CollectionChangeAction.Refresh, InvalidRowHandle);
        }

        public void UnselectAll()
        {
            selectedItems.Clear();
            RaiseSelectionChanged(CollectionChangeAction.Refresh, InvalidRowHandle);
        }

        protected void RaiseSelectionChanged(CollectionChangeAction action, int rowHandle)
        {
            SelectedItem = selectedItems.Count > 0 ? selectedItems[selectedItems.Count - 1] : null;
            OnSelectionChanged(new GridSelectionChangedEventArgs(action, rowHandle));
        }

        protected virtual void OnSelectionChanged(GridSelectionChangedEventArgs e) => SelectionChanged?.Invoke(this, e);
        #endregion

        #region summaries
        /// <summary>Recomputes the total summaries (Custom ones through CustomSummaryExists/CustomSummary).</summary>
        public void UpdateTotalSummary()
        {
            totals.Clear();
            var rows = Rows;
            foreach (var item in TotalSummary)
            {
                if (item.SummaryType == SummaryItemType.Custom)
                {
                    var ex = new CustomSummaryExistEventArgs(item, -1);
                    CustomSummaryExists?.Invoke(this, ex);
                    if (!ex.Exists) continue;
                    var start = new CustomSummaryEventArgs(item, CustomSummaryProcess.Start, InvalidRowHandle, null, null, null);
                    CustomSummary?.Invoke(this, start);
                    object total = start.TotalValue;
                    for (int i = 0; i < rows.Count; i++)
                    {
                        var e = new CustomSummaryEventArgs(item, CustomSummaryProcess.Calculate, i, rows[i], GetCellValue(i, item.FieldName), total);
                        CustomSummary?.Invoke(this, e);
                        total = e.TotalValue;
                    }
                    var fin = new CustomSummaryEventArgs(item, CustomSummaryProcess.Finalize, InvalidRowHandle, null, null, total);
                    CustomSummary?.Invoke(this, fin);
                    totals[item] = fin.TotalValue;
                    continue;
                }
                var values = Enumerable.Range(0, rows.Count).Select(i => GetCellValue(i, item.FieldName)).Where(v => v != null && v != DBNull.Value).ToList();
                var nums = values.Where(v => v is IConvertible && !(v is string) && !(v is DateTime)).Select(v => System.Convert.ToDecimal(v, CultureInfo.InvariantCulture)).ToList();
                switch (item.SummaryType)
                {
                    case SummaryItemType.Count: totals[item] = rows.Count; break;
                    case SummaryItemType.Sum: totals[item] = nums.Sum(); break;
                    case SummaryItemType.Average: totals[item] = nums.Count == 0 ? (object)null : nums.Average(); break;
                    case SummaryItemType.Min: totals[item] = values.Count == 0 ? null : values.Min(); break;
                    case SummaryItemType.Max: totals[item] = values.Count == 0 ? null : values.Max(); break;
                }
            }
        }

        public object GetTotalSummaryValue(GridSummaryItem item)
        {
            if (!totals.ContainsKey(item)) UpdateTotalSummary();
            return totals.TryGetValue(item, out var v) ? v : null;
        }
        #endregion

        #region layout
        /// <summary>Writes the columns' Visible, VisibleIndex, Width, SortIndex and SortOrder as XML.</summary>
        public void SaveLayoutToStream(Stream stream)
        {
            var doc = new XElement("GridLayout", Columns.Select(c => new XElement("Column",
                new XAttribute("FieldName", c.FieldName ?? ""), new XAttribute("Visible", c.Visible), new XAttribute("VisibleIndex", c.VisibleIndex),
                new XAttribute("Width", new GridLengthConverter().ConvertToInvariantString(c.Width)), new XAttribute("SortIndex", c.SortIndex), new XAttribute("SortOrder", c.SortOrder))));
            doc.Save(stream);
        }

        /// <summary>Applies a layout written by SaveLayoutToStream to the columns with the same FieldName.</summary>
        public void RestoreLayoutFromStream(Stream stream)
        {
            var doc = XElement.Load(stream);
            foreach (var x in doc.Elements("Column"))
            {
                var c = Columns[(string)x.Attribute("FieldName")];
                if (c == null) continue;
                c.Visible = (bool)x.Attribute("Visible");
                c.VisibleIndex = (int)x.Attribute("VisibleIndex");
                c.Width = (GridLength)new GridLengthConverter().ConvertFromInvariantString((string)x.Attribute("Width"));
                c.SortIndex = (int)x.Attribute("SortIndex");
                c.SortOrder = (ColumnSortOrder)Enum.Parse(typeof(ColumnSortOrder), (string)x.Attribute("SortOrder"));
            }
        }
        #endregion
    }
}
