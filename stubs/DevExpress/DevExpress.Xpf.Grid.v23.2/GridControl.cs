// Stand-in for DevExpress.Xpf.Grid.GridControl (v23.2): rows come from ItemsSource in list order (row
// handle = list index = visible index; no sorting or grouping is done); cells are read and written
// through the row's properties (dotted paths allowed) or, for unbound columns, through
// CustomUnboundColumnData; SetCellValue raises the view's CellValueChanged when the value changes;
// selection raises SelectionChanged; layouts are saved/restored as a small XML of column settings.
// It is drawn as a plain WPF DataGrid (code-built template): the rows, one text (or check box, for
// bool) column per GridColumn (shown while Visible; read-only when the view's AllowEditing is off
// or the column is ReadOnly); cells show the row's property at FieldName (unbound columns through
// CustomUnboundColumnData) and a cell edited there is written through SetCellValue. The DataGrid's
// current row and selection follow FocusedRowHandle/CurrentItem and the selection calls, and back.
// The DataGrid adds, deletes and sorts no rows itself.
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
using System.Windows.Data;
using System.Windows.Markup;
using System.Xml.Linq;
using DevExpress.Utils;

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
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((GridControl)d).ShowCurrent()));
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
            Columns.CollectionChanged += (s, e) => ShowColumns();
        }

        public object ItemsSource { get => GetValue(ItemsSourceProperty); set => SetValue(ItemsSourceProperty, value); }
        public object CurrentItem { get => GetValue(CurrentItemProperty); set => SetValue(CurrentItemProperty, value); }
        public object SelectedItem { get => GetValue(SelectedItemProperty); set => SetValue(SelectedItemProperty, value); }
        public GridColumn CurrentColumn { get => (GridColumn)GetValue(CurrentColumnProperty); set => SetValue(CurrentColumnProperty, value); }
        public DataViewBase View { get => (DataViewBase)GetValue(ViewProperty); set => SetValue(ViewProperty, value); }

        public GridColumnCollection Columns { get; } = new GridColumnCollection();
        public GridSummaryItemCollection TotalSummary { get; } = new GridSummaryItemCollection();
        /// <summary>
        /// Group summaries are only held; this stub has no groups and computes none of them,
        /// whereas DevExpress works out these items for each group row.
        /// </summary>
        public GridSummaryItemCollection GroupSummary { get; } = new GridSummaryItemCollection();

        public AutoGenerateColumnsMode AutoGenerateColumns { get; set; }
        public MultiSelectMode SelectionMode { get; set; }
        public bool AutoExpandAllGroups { get; set; }
        public bool ShowBorder { get; set; } = true;
        public bool EnableSmartColumnsGeneration { get; set; }
        /// <summary>
        /// Kept only; nothing here reads it, whereas DevExpress re-sorts, re-filters and regroups
        /// rows when an item's property changes while it is on.
        /// </summary>
        public bool AllowLiveDataShaping { get; set; }
        /// <summary>
        /// Kept only; this stub shows no loading panel, unlike DevExpress, which shows one while
        /// the grid loads data.
        /// </summary>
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

        /// <summary>
        /// No filter is applied here, so every source row counts; DevExpress leaves filtered-out
        /// rows out of this count and counts group rows in it.
        /// </summary>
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
        /// <summary>
        /// Always 0 here, as no rows are grouped; in DevExpress a data row under groups reports its
        /// grouping level instead.
        /// </summary>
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
            ShowRows();
        }

        protected virtual void OnItemsSourceChanged()
        {
            cachedRows = null; newRow = null;
            unboundValues.Clear();
            selectedItems = new ObservableCollection<object>();
            if (AutoGenerateColumns != AutoGenerateColumnsMode.None) GenerateColumns();
            ShowColumns();
            ShowRows();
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
            ShowRows();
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
            ShowRows();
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
            ShowSelection();
            OnSelectionChanged(new GridSelectionChangedEventArgs(action, rowHandle));
        }

        protected virtual void OnSelectionChanged(GridSelectionChangedEventArgs e) => SelectionChanged?.Invoke(this, e);
        #endregion

        #region summaries
        /// <summary>Recomputes the total summaries (Custom ones through CustomSummaryExists/CustomSummary).</summary>
        public void UpdateTotalSummary()
        {
            // The totals are computed here and then kept; cell edits, new rows and deleted rows do
            // not clear them, so they stay as they were until this method runs again, whereas
            // DevExpress recalculates total summaries as the grid's data changes.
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
            // Only an item never computed triggers a recomputation; an item already in totals
            // returns its stored value even after the rows have changed.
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

        #region drawing (a plain WPF DataGrid)
        private DataGrid dataGrid;
        private bool syncingGrid;
        private readonly Dictionary<DataGridColumn, GridColumn> shownColumns = new Dictionary<DataGridColumn, GridColumn>();

        static GridControl()
        {
            TemplateProperty.OverrideMetadata(typeof(GridControl), new FrameworkPropertyMetadata(
                new ControlTemplate(typeof(GridControl)) { VisualTree = new FrameworkElementFactory(typeof(DataGrid), "PART_Grid") }));
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            if (dataGrid != null)
            {
                dataGrid.SelectionChanged -= OnGridSelectionChanged;
                dataGrid.CurrentCellChanged -= OnGridCurrentCellChanged;
                dataGrid.CellEditEnding -= OnGridCellEditEnding;
            }
            dataGrid = GetTemplateChild("PART_Grid") as DataGrid;
            if (dataGrid == null) return;
            dataGrid.AutoGenerateColumns = false;
            dataGrid.CanUserAddRows = false;
            dataGrid.CanUserDeleteRows = false;
            dataGrid.CanUserSortColumns = false;
            dataGrid.SelectionMode = SelectionMode == MultiSelectMode.None ? DataGridSelectionMode.Single : DataGridSelectionMode.Extended;
            dataGrid.SetBinding(DataGrid.IsReadOnlyProperty, new Binding("View.AllowEditing") { Source = this, Converter = DevExpress.Xpf.Editors.NotConverter.Instance });
            dataGrid.SelectionChanged += OnGridSelectionChanged;
            dataGrid.CurrentCellChanged += OnGridCurrentCellChanged;
            dataGrid.CellEditEnding += OnGridCellEditEnding;
            ShowColumns();
            ShowRows();
        }

        /// <summary>One DataGrid column per GridColumn, in VisibleIndex order (as ExportToXlsx).</summary>
        private void ShowColumns()
        {
            if (dataGrid == null) return;
            dataGrid.Columns.Clear();
            shownColumns.Clear();
            foreach (var c in Columns.OrderBy(x => x.VisibleIndex < 0 ? int.MaxValue : x.VisibleIndex))
            {
                var type = c.UnboundType == UnboundColumnType.Boolean ? typeof(bool) : c.IsUnbound ? null : FieldType(c.FieldName);
                DataGridBoundColumn col = type != null && (Nullable.GetUnderlyingType(type) ?? type) == typeof(bool) ? new DataGridCheckBoxColumn() : (DataGridBoundColumn)new DataGridTextColumn();
                if (c.IsUnbound) col.Binding = new Binding { Mode = BindingMode.OneWay, Converter = new UnboundCell(this, c) };
                else if (!string.IsNullOrEmpty(c.FieldName)) col.Binding = new Binding(c.FieldName) { Mode = BindingMode.OneWay, ConverterCulture = CultureInfo.CurrentCulture };
                col.Header = c.Header ?? c.FieldName;
                col.IsReadOnly = c.ReadOnly || c.AllowEditing == DefaultBoolean.False;
                if (c.Width.IsAbsolute) col.Width = c.Width.Value;
                BindingOperations.SetBinding(col, DataGridColumn.VisibilityProperty, new Binding("Visible") { Source = c, Converter = new BooleanToVisibilityConverter() });
                shownColumns[col] = c;
                dataGrid.Columns.Add(col);
            }
        }

        /// <summary>The type of the rows' property at a (dotted) path; null when unknown.</summary>
        private Type FieldType(string path)
        {
            if (string.IsNullOrEmpty(path)) return null;
            var first = Rows.Count > 0 ? Rows[0] : null;
            var itemType = ItemType();
            var props = first != null ? TypeDescriptor.GetProperties(first) : itemType != null ? TypeDescriptor.GetProperties(itemType) : null;
            PropertyDescriptor p = null;
            foreach (var part in path.Split('.'))
            {
                p = props?.Find(part, true);
                if (p == null) return null;
                props = TypeDescriptor.GetProperties(p.PropertyType);
            }
            return p.PropertyType;
        }

        /// <summary>Gives the DataGrid the rows (the same list, so row handle = list index) and redraws them.</summary>
        private void ShowRows()
        {
            if (dataGrid == null) return;
            syncingGrid = true;
            try
            {
                var rows = Rows;
                if (!ReferenceEquals(dataGrid.ItemsSource, rows)) dataGrid.ItemsSource = rows;
                else if (dataGrid.Items is IEditableCollectionView v && !v.IsAddingNew && !v.IsEditingItem) dataGrid.Items.Refresh();
            }
            finally { syncingGrid = false; }
            ShowSelection();
            ShowCurrent();
        }

        /// <summary>The DataGrid selects the rows in SelectedItems.</summary>
        private void ShowSelection()
        {
            if (dataGrid == null || syncingGrid) return;
            syncingGrid = true;
            try
            {
                if (dataGrid.SelectionMode == DataGridSelectionMode.Single)
                    dataGrid.SelectedItem = SelectedItem != null && dataGrid.Items.Contains(SelectedItem) ? SelectedItem : null;
                else
                {
                    dataGrid.SelectedItems.Clear();
                    foreach (var row in selectedItems) if (dataGrid.Items.Contains(row)) dataGrid.SelectedItems.Add(row);
                }
            }
            finally { syncingGrid = false; }
        }

        /// <summary>The DataGrid's current row is CurrentItem (the focused row).</summary>
        private void ShowCurrent()
        {
            if (dataGrid == null || syncingGrid) return;
            var item = CurrentItem;
            if (item == null || !dataGrid.Items.Contains(item)) return;
            syncingGrid = true;
            try
            {
                dataGrid.CurrentItem = item;
                if (dataGrid.IsLoaded) dataGrid.ScrollIntoView(item);
            }
            finally { syncingGrid = false; }
        }

        /// <summary>Rows selected or unselected in the DataGrid are selected or unselected here (raising SelectionChanged).</summary>
        private void OnGridSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (syncingGrid || !ReferenceEquals(e.OriginalSource, dataGrid)) return;
            syncingGrid = true;
            try
            {
                foreach (var row in e.RemovedItems) UnselectItem(GetRowHandleByItem(row));
                foreach (var row in e.AddedItems) SelectItem(GetRowHandleByItem(row));
            }
            finally { syncingGrid = false; }
        }

        /// <summary>The DataGrid's current row and column become the focused row and CurrentColumn.</summary>
        private void OnGridCurrentCellChanged(object sender, EventArgs e)
        {
            if (syncingGrid) return;
            int handle = GetRowHandleByItem(dataGrid.CurrentItem);
            if (handle == InvalidRowHandle) return;
            syncingGrid = true;
            try
            {
                if (dataGrid.CurrentColumn != null && shownColumns.TryGetValue(dataGrid.CurrentColumn, out var column)) CurrentColumn = column;
                if (View != null) View.FocusedRowHandle = handle;
                else CurrentItem = GetRow(handle);
            }
            finally { syncingGrid = false; }
        }

        /// <summary>A cell edited in the DataGrid is written through SetCellValue (so CellValueChanged is raised); text that does not convert keeps the cell in edit.</summary>
        private void OnGridCellEditEnding(object sender, DataGridCellEditEndingEventArgs e)
        {
            if (e.EditAction != DataGridEditAction.Commit || !shownColumns.TryGetValue(e.Column, out var column)) return;
            object value = e.EditingElement is CheckBox check ? (object)check.IsChecked : (e.EditingElement as TextBox)?.Text;
            try { SetCellValue(GetRowHandleByItem(e.Row.Item), column, value); }
            catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is OverflowException || ex is ArgumentException) { e.Cancel = true; }
        }

        /// <summary>Ends the edit in progress in the DataGrid (DataViewBase.CommitEditing).</summary>
        internal void CommitShownEdit() => dataGrid?.CommitEdit(DataGridEditingUnit.Row, true);

        /// <summary>An unbound cell's value, read through GetCellValue (text for a text column).</summary>
        private sealed class UnboundCell : IValueConverter
        {
            private readonly GridControl grid;
            private readonly GridColumn column;
            public UnboundCell(GridControl grid, GridColumn column) { this.grid = grid; this.column = column; }
            public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
            {
                var v = grid.GetCellValue(grid.GetRowHandleByItem(value), column);
                return targetType == typeof(string) ? System.Convert.ToString(v, CultureInfo.CurrentCulture) : v;
            }
            public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) => Binding.DoNothing;
        }

        #endregion
    }
}
