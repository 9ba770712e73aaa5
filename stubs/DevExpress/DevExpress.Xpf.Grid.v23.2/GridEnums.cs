// Stand-ins for the enums of DevExpress.Xpf.Grid (v23.2) that the XAML sets (plus ColumnSortOrder,
// UnboundColumnType and SummaryItemType, which DevExpress keeps in DevExpress.Data; here they sit in
// DevExpress.Xpf.Grid so that the grid XAML namespace reaches them).
namespace DevExpress.Xpf.Grid
{
    public enum AutoGenerateColumnsMode { None, AddNew, KeepOld, RemoveOld }
    public enum MultiSelectMode { None, Row, MultipleRow, Cell }
    public enum SummaryItemType { Sum, Min, Max, Count, Average, Custom, None }
    public enum GridSummaryItemAlignment { Default, Left, Right }
    public enum ColumnSortOrder { None, Ascending, Descending }
    public enum UnboundColumnType { Bound, Integer, Decimal, DateTime, String, Boolean, Object }
    public enum BestFitMode { Default, AllRows, VisibleRows, DistinctValues, Smart }
    public enum FilterPopupMode { Default, List, CheckedList, Custom, Date, DateAlt, DateSmart, DateCompact, Excel, ExcelSmart }
    public enum GridViewNavigationStyle { Row, Cell, None }
    public enum ShowFilterPanelMode { Default, ShowAlways, Never }
    public enum ShowSearchPanelMode { Default, Always, Never, HotKey }
    public enum NewItemRowPosition { None, Top, Bottom }
    public enum GroupSummaryDisplayMode { Default, AlignByColumns }
    public enum CustomSummaryProcess { Start, Calculate, Finalize }
}
