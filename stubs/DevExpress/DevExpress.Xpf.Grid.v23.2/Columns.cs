// Stand-ins for DevExpress.Xpf.Grid (v23.2) columns and summaries: ColumnBase, GridColumn,
// GridColumnCollection, GridSummaryItem, GridSummaryItemCollection. They only hold values.
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using DevExpress.Utils;
using DevExpress.Xpf.Editors.Settings;

namespace DevExpress.Xpf.Grid
{
    /// <summary>Stand-in for DevExpress.Xpf.Grid.ColumnBase: a grid column bound to FieldName.</summary>
    public class ColumnBase : FrameworkContentElement
    {
        public static readonly DependencyProperty FieldNameProperty = DependencyProperty.Register("FieldName", typeof(string), typeof(ColumnBase));
        public static readonly DependencyProperty HeaderProperty = DependencyProperty.Register("Header", typeof(object), typeof(ColumnBase));
        public static readonly DependencyProperty VisibleProperty = DependencyProperty.Register("Visible", typeof(bool), typeof(ColumnBase), new PropertyMetadata(true));
        public static readonly DependencyProperty VisibleIndexProperty = DependencyProperty.Register("VisibleIndex", typeof(int), typeof(ColumnBase), new PropertyMetadata(-1));
        public static readonly DependencyProperty ReadOnlyProperty = DependencyProperty.Register("ReadOnly", typeof(bool), typeof(ColumnBase));
        public static readonly DependencyProperty AllowEditingProperty = DependencyProperty.Register("AllowEditing", typeof(DefaultBoolean), typeof(ColumnBase), new PropertyMetadata(DefaultBoolean.Default));
        public static readonly DependencyProperty WidthProperty = DependencyProperty.Register("Width", typeof(GridLength), typeof(ColumnBase), new PropertyMetadata(GridLength.Auto));
        public static readonly DependencyProperty EditSettingsProperty = DependencyProperty.Register("EditSettings", typeof(BaseEditSettings), typeof(ColumnBase));
        public static readonly DependencyProperty CellTemplateProperty = DependencyProperty.Register("CellTemplate", typeof(DataTemplate), typeof(ColumnBase));

        public string FieldName { get => (string)GetValue(FieldNameProperty); set => SetValue(FieldNameProperty, value); }
        public object Header { get => GetValue(HeaderProperty); set => SetValue(HeaderProperty, value); }
        public bool Visible { get => (bool)GetValue(VisibleProperty); set => SetValue(VisibleProperty, value); }
        public int VisibleIndex { get => (int)GetValue(VisibleIndexProperty); set => SetValue(VisibleIndexProperty, value); }
        public bool ReadOnly { get => (bool)GetValue(ReadOnlyProperty); set => SetValue(ReadOnlyProperty, value); }
        public DefaultBoolean AllowEditing { get => (DefaultBoolean)GetValue(AllowEditingProperty); set => SetValue(AllowEditingProperty, value); }
        public GridLength Width { get => (GridLength)GetValue(WidthProperty); set => SetValue(WidthProperty, value); }
        public BaseEditSettings EditSettings { get => (BaseEditSettings)GetValue(EditSettingsProperty); set => SetValue(EditSettingsProperty, value); }
        public DataTemplate CellTemplate { get => (DataTemplate)GetValue(CellTemplateProperty); set => SetValue(CellTemplateProperty, value); }
        public BindingBase Binding { get; set; }
        public UnboundColumnType UnboundType { get; set; }
        /// <summary>
        /// Kept only; this stub never evaluates it, so an unbound column gets values only through
        /// GridControl.CustomUnboundColumnData, whereas DevExpress computes the cells of a column
        /// with an UnboundExpression from that expression.
        /// </summary>
        public string UnboundExpression { get; set; }
        public double MinWidth { get; set; }
        public bool AllowBestFit { get; set; } = true;
        public BestFitMode BestFitMode { get; set; }
        public FilterPopupMode FilterPopupMode { get; set; }
        public DefaultBoolean AllowGrouping { get; set; } = DefaultBoolean.Default;
        public bool IsSmart { get; set; }
        public string MemberBindingPath { get; set; }
        public Type DataType { get; set; }
        public object HeaderToolTip { get; set; }
        public HorizontalAlignment HorizontalHeaderContentAlignment { get; set; }
        /// <summary>
        /// SortIndex and SortOrder are only stored (and written to or read from the saved layout);
        /// setting them sorts nothing here, whereas in DevExpress they sort the grid's rows.
        /// </summary>
        public int SortIndex { get; set; } = -1;
        /// <summary>The column's grouping level (-1: not grouped); kept, the stand-in does not group.</summary>
        public int GroupIndex { get; set; } = -1;
        public ColumnSortOrder SortOrder { get; set; }

        /// <summary>The caption the column chooser shows: the header, else the field name.</summary>
        public string ActualColumnChooserHeaderCaption => Header?.ToString() ?? FieldName;

        internal bool IsUnbound => UnboundType != UnboundColumnType.Bound;
    }

    /// <summary>Stand-in for DevExpress.Xpf.Grid.GridColumn.</summary>
    public class GridColumn : ColumnBase { }

    /// <summary>Stand-in for DevExpress.Xpf.Grid.GridColumnCollection: also indexed by field name.</summary>
    public class GridColumnCollection : ObservableCollection<GridColumn>
    {
        public GridColumn this[string fieldName] => this.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase));
    }

    /// <summary>Stand-in for DevExpress.Xpf.Grid.GridSummaryItem.</summary>
    public class GridSummaryItem : FrameworkContentElement
    {
        public string FieldName { get; set; }
        public SummaryItemType SummaryType { get; set; }
        public GridSummaryItemAlignment Alignment { get; set; }
        public string DisplayFormat { get; set; }
        public string ShowInColumn { get; set; }
        public string ShowInGroupColumnFooter { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Grid.GridSummaryItemCollection.</summary>
    public class GridSummaryItemCollection : ObservableCollection<GridSummaryItem> { }
}
