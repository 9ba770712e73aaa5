// Stand-in for DevExpress.Spreadsheet (v23.2): Workbook, Worksheet, Cell, CellRange, CellValue and
// the formatting members that the program's listings call (values, NumberFormat, Formula, Fill,
// Borders, Font, Alignment, CopyFrom, column widths). Workbooks are read and written by
// NPOI 2.7.2: .xls (HSSF) and .xlsx (XSSF); a workbook saved in the other format is copied
// cell by cell (values, formulas, styles, widths, merged cells).
// Formulas may be written as the Spanish-culture program writes them ("=SUMA(A1:A3)",
// "=REDONDEAR(B2;2)"): function names and ';' separators are turned into NPOI's English form.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text.RegularExpressions;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using NPOI.XSSF.UserModel;

namespace DevExpress.Spreadsheet
{
    public enum DocumentFormat { Undefined = 0, Xlsx = 1, Xls = 2 }
    public enum BorderLineStyle { None = 0, Thin = 1, Medium = 2, Thick = 5 }
    public enum SpreadsheetHorizontalAlignment { General = 0, Left = 1, Center = 2, Right = 3 }
    public enum PasteSpecial { Formats = 2 }

    public class Workbook : IDisposable
    {
        internal IWorkbook Book;
        public WorksheetCollection Worksheets { get; }

        public Workbook() { Worksheets = new WorksheetCollection(this); CreateNewDocument(); }

        public void Dispose() => Book.Close();

        /// <summary>An empty workbook with one sheet, "Sheet1".</summary>
        public void CreateNewDocument()
        {
            Book = new HSSFWorkbook();
            Book.CreateSheet("Sheet1");
            Styles.Clear();
        }

        public void LoadDocument(byte[] document, DocumentFormat format) => LoadDocument(new MemoryStream(document), format);
        public void LoadDocument(string fileName, DocumentFormat format) { using (var s = File.OpenRead(fileName)) LoadDocument(s, format); }
        public void LoadDocument(Stream stream, DocumentFormat format)
        {
            Book = format == DocumentFormat.Xlsx ? (IWorkbook)new XSSFWorkbook(stream) : new HSSFWorkbook(stream);
            Styles.Clear();
        }

        public byte[] SaveDocument(DocumentFormat format)
        {
            IWorkbook book = Book;
            if (format == DocumentFormat.Xlsx && !(book is XSSFWorkbook)) book = Convert.Copy(Book, new XSSFWorkbook());
            if (format != DocumentFormat.Xlsx && !(book is HSSFWorkbook)) book = Convert.Copy(Book, new HSSFWorkbook());
            try { NPOI.SS.Formula.BaseFormulaEvaluator.EvaluateAllFormulaCells(book); } catch (Exception) { /* left for Excel to calculate */ }
            for (int i = 0; i < book.NumberOfSheets; i++) book.GetSheetAt(i).ForceFormulaRecalculation = true;
            var ms = new MemoryStream();
            book.Write(ms, true);
            return ms.ToArray();
        }

        public void SaveDocument(string fileName, DocumentFormat format) => File.WriteAllBytes(fileName, SaveDocument(format));

        // Derived styles, keyed by the original style index and the change made to it, so that a
        // change repeated on many cells creates one style only.
        internal readonly Dictionary<string, ICellStyle> Styles = new Dictionary<string, ICellStyle>();

        internal void Restyle(ICell cell, string change, Action<ICellStyle> apply)
        {
            string key = cell.CellStyle.Index + "|" + change;
            if (!Styles.TryGetValue(key, out var style))
            {
                style = Book.CreateCellStyle();
                style.CloneStyleFrom(cell.CellStyle);
                apply(style);
                Styles[key] = style;
            }
            cell.CellStyle = style;
        }

        internal IFont CopyFont(ICellStyle style, Action<IFont> apply)
        {
            var old = style.GetFont(Book);
            var f = Book.CreateFont();
            f.FontName = old.FontName; f.FontHeight = old.FontHeight; f.IsBold = old.IsBold; f.IsItalic = old.IsItalic;
            f.Color = old.Color; f.Underline = old.Underline;
            apply(f);
            return f;
        }

        internal short Indexed(Color c) =>
            Book is HSSFWorkbook h ? h.GetCustomPalette().FindSimilarColor(c.R, c.G, c.B).Indexed : (short)0;
    }

    public class WorksheetCollection
    {
        readonly Workbook wb;
        internal WorksheetCollection(Workbook wb) { this.wb = wb; }
        public Worksheet this[int index] => new Worksheet(wb, wb.Book.GetSheetAt(index));
        public int Count => wb.Book.NumberOfSheets;
        public Worksheet Add() => new Worksheet(wb, wb.Book.CreateSheet("Sheet" + (wb.Book.NumberOfSheets + 1)));
    }

    public class Worksheet
    {
        internal readonly Workbook Wb;
        internal readonly ISheet Sheet;
        internal Worksheet(Workbook wb, ISheet sheet) { Wb = wb; Sheet = sheet; Cells = new CellCollection(this); Range = new IRangeProvider(this); Columns = new ColumnCollection(this); }

        public CellCollection Cells { get; }
        public IRangeProvider Range { get; }
        public ColumnCollection Columns { get; }

        public string Name
        {
            get => Sheet.SheetName;
            set => Wb.Book.SetSheetName(Wb.Book.GetSheetIndex(Sheet), value);
        }

        /// <summary>From the first to the last row and column that hold cells.</summary>
        public CellRange GetUsedRange()
        {
            int lastCol = 0, firstCol = int.MaxValue;
            for (int r = Sheet.FirstRowNum; r <= Sheet.LastRowNum; r++)
            {
                var row = Sheet.GetRow(r);
                if (row == null || row.FirstCellNum < 0) continue;
                firstCol = Math.Min(firstCol, row.FirstCellNum); lastCol = Math.Max(lastCol, row.LastCellNum - 1);
            }
            if (firstCol == int.MaxValue) firstCol = 0;
            return new CellRange(this, Sheet.FirstRowNum, firstCol, Sheet.LastRowNum, lastCol);
        }
    }

    public class CellCollection
    {
        readonly Worksheet ws;
        internal CellCollection(Worksheet ws) { this.ws = ws; }
        /// <summary>A cell by its A1 reference.</summary>
        public Cell this[string reference] { get { var c = new CellReference(reference); return new Cell(ws, c.Row, c.Col); } }
        /// <summary>A cell by row and column, both from 0.</summary>
        public Cell this[int rowIndex, int columnIndex] => new Cell(ws, rowIndex, columnIndex);
    }

    public class IRangeProvider
    {
        readonly Worksheet ws;
        internal IRangeProvider(Worksheet ws) { this.ws = ws; }
        /// <summary>A range by its A1 reference, such as "B7:I7".</summary>
        public CellRange this[string reference]
        {
            get
            {
                var a = AreaReference.IsContiguous(reference) && reference.Contains(":")
                    ? new AreaReference(reference, ws.Wb.Book.SpreadsheetVersion) : null;
                if (a == null) { var c = new CellReference(reference); return new CellRange(ws, c.Row, c.Col, c.Row, c.Col); }
                return new CellRange(ws, a.FirstCell.Row, a.FirstCell.Col, a.LastCell.Row, a.LastCell.Col);
            }
        }
    }

    public class ColumnCollection
    {
        readonly Worksheet ws;
        internal ColumnCollection(Worksheet ws) { this.ws = ws; }
        public Column this[string heading] => new Column(ws, CellReference.ConvertColStringToIndex(heading));
        /// <summary>A column by index, from 0.</summary>
        public Column this[int index] => new Column(ws, index);
    }

    public class Column
    {
        readonly Worksheet ws; readonly int index;
        internal Column(Worksheet ws, int index) { this.ws = ws; this.index = index; }

        public double WidthInCharacters
        {
            get => ws.Sheet.GetColumnWidth(index) / 256.0;
            set => ws.Sheet.SetColumnWidth(index, (int)Math.Round(value * 256));
        }

        /// <summary>Copies the width and the cell formats of source onto this column.</summary>
        public void CopyFrom(Column source, PasteSpecial pasteType)
        {
            ws.Sheet.SetColumnWidth(index, ws.Sheet.GetColumnWidth(source.index));
            for (int r = ws.Sheet.FirstRowNum; r <= ws.Sheet.LastRowNum; r++)
            {
                var from = ws.Sheet.GetRow(r)?.GetCell(source.index);
                if (from != null) CellRange.Get(ws, r, index).CellStyle = from.CellStyle;
            }
        }
    }

    public class CellRange
    {
        internal readonly Worksheet Ws;
        internal readonly int Top, Left, Bottom, Right;

        internal CellRange(Worksheet ws, int top, int left, int bottom, int right)
        { Ws = ws; Top = top; Left = left; Bottom = bottom; Right = right; }

        public int RowCount => Bottom - Top + 1;
        public int ColumnCount => Right - Left + 1;
        public Borders Borders => new Borders(this);
        public SpreadsheetFont Font => new SpreadsheetFont(this);
        public Fill Fill => new Fill(this);
        public Alignment Alignment => new Alignment(this);

        /// <summary>
        /// The getter gives back only a color set through this same CellRange object. Cells[...]
        /// and Range[...] build a new object on each call, so reading FillColor from a fresh one
        /// gives Color.Empty here, while DevExpress reads the cell's actual fill.
        /// </summary>
        public Color FillColor
        {
            get => fill;
            set { fill = value; Fill.BackgroundColor = value; }
        }
        Color fill = Color.Empty;

        public string NumberFormat
        {
            get => Get(Ws, Top, Left).CellStyle.GetDataFormatString();
            set
            {
                short f = Ws.Wb.Book.CreateDataFormat().GetFormat(value);
                Each(c => Ws.Wb.Restyle(c, "fmt" + f, s => s.DataFormat = f));
            }
        }

        /// <summary>Copies the formats of source's top-left cell onto every cell of this range.</summary>
        public void CopyFrom(CellRange source, PasteSpecial pasteType)
        {
            // pasteType is ignored, and the style of source's top-left cell is put on every cell
            // of this range. A source of several cells is therefore not copied cell by cell onto
            // the matching cells, as DevExpress does.
            var style = Get(source.Ws, source.Top, source.Left).CellStyle;
            Each(c => c.CellStyle = style);
        }

        internal void Each(Action<ICell> action)
        {
            for (int r = Top; r <= Bottom; r++)
                for (int c = Left; c <= Right; c++) action(Get(Ws, r, c));
        }

        internal static ICell Get(Worksheet ws, int row, int col)
        {
            var r = ws.Sheet.GetRow(row) ?? ws.Sheet.CreateRow(row);
            return r.GetCell(col) ?? r.CreateCell(col);
        }
    }

    public class Cell : CellRange
    {
        internal Cell(Worksheet ws, int row, int col) : base(ws, row, col, row, col) { }
        ICell C => Get(Ws, Top, Left);

        public CellValue Value
        {
            get => CellValue.From(C);
            set
            {
                var c = C;
                object v = value?.Raw;
                if (v == null) c.SetBlank();
                else if (v is string s) c.SetCellValue(s);
                else if (v is bool b) c.SetCellValue(b);
                else if (v is DateTime d)
                {
                    c.SetCellValue(d);
                    if (!DateUtil.IsADateFormat(c.CellStyle.DataFormat, c.CellStyle.GetDataFormatString()))
                        NumberFormat = d.TimeOfDay == TimeSpan.Zero ? "dd/mm/yyyy" : "dd/mm/yyyy hh:mm";
                }
                else c.SetCellValue((double)v);
            }
        }

        public string Formula
        {
            get => C.CellType == CellType.Formula ? "=" + C.CellFormula : null;
            set => C.SetCellFormula(FormulaText.ToNpoi(value));
        }
    }

    /// <summary>A cell value: empty, text, number, boolean or date.</summary>
    public class CellValue
    {
        internal readonly object Raw;
        CellValue(object raw) { Raw = raw; }

        public static readonly CellValue Empty = new CellValue(null);
        public bool IsEmpty => Raw == null;
        public bool IsNumeric => Raw is double;
        public bool IsText => Raw is string;
        public bool IsDateTime => Raw is DateTime;
        public double NumericValue => Raw is double d ? d : Raw is DateTime t ? t.ToOADate() : Raw is bool b ? (b ? 1 : 0) : 0;
        public DateTime DateTimeValue => Raw is DateTime t ? t : Raw is double d ? DateTime.FromOADate(d) : DateTime.MinValue;
        public string TextValue => Raw as string;
        public bool BooleanValue => Raw is bool b && b;

        public override string ToString() => Raw == null ? "" : Raw is DateTime d ? d.ToString() : System.Convert.ToString(Raw);

        /// <summary>Any value the callers assign: numbers, text, booleans, dates, or null.</summary>
        public static CellValue FromObject(object value)
        {
            switch (value)
            {
                case null: case DBNull _: return Empty;
                case CellValue cv: return cv;
                case string s: return new CellValue(s);
                case bool b: return new CellValue(b);
                case DateTime d: return new CellValue(d);
                case char ch: return new CellValue(ch.ToString());
                case IConvertible n: return new CellValue(System.Convert.ToDouble(n));
                default: return new CellValue(value.ToString());
            }
        }

        public static implicit operator CellValue(string value) => FromObject(value);
        public static implicit operator CellValue(double value) => new CellValue(value);
        public static implicit operator CellValue(decimal value) => new CellValue((double)value);
        public static implicit operator CellValue(int value) => new CellValue((double)value);
        public static implicit operator CellValue(long value) => new CellValue((double)value);
        public static implicit operator CellValue(float value) => new CellValue((double)value);
        public static implicit operator CellValue(bool value) => new CellValue(value);
        public static implicit operator CellValue(DateTime value) => new CellValue(value);
        public static implicit operator CellValue(double? value) => FromObject(value);
        public static implicit operator CellValue(decimal? value) => FromObject(value);
        public static implicit operator CellValue(int? value) => FromObject(value);
        public static implicit operator CellValue(long? value) => FromObject(value);
        public static implicit operator CellValue(bool? value) => FromObject(value);
        public static implicit operator CellValue(DateTime? value) => FromObject(value);

        internal static CellValue From(ICell c)
        {
            // A formula cell gives the result already stored with it, since nothing here
            // calculates formulas before SaveDocument, while DevExpress calculates them. An error
            // result or a blank cell gives Empty, as this CellValue has no error kind, unlike the
            // IsError of DevExpress.
            var type = c.CellType == CellType.Formula ? c.CachedFormulaResultType : c.CellType;
            switch (type)
            {
                case CellType.String: return new CellValue(c.StringCellValue);
                case CellType.Boolean: return new CellValue(c.BooleanCellValue);
                case CellType.Numeric:
                    return DateUtil.IsCellDateFormatted(c) ? new CellValue(c.DateCellValue ?? DateTime.MinValue) : new CellValue(c.NumericCellValue);
                default: return Empty;
            }
        }
    }

    public class Fill
    {
        readonly CellRange range;
        internal Fill(CellRange range) { this.range = range; }
        public Color BackgroundColor
        {
            // Reading always gives Color.Empty here, whatever the fill is; DevExpress returns the
            // range's background color.
            get => Color.Empty;
            set
            {
                var wb = range.Ws.Wb;
                short idx = wb.Indexed(value);
                range.Each(c => wb.Restyle(c, "fill" + value.ToArgb(), s =>
                {
                    s.FillPattern = FillPattern.SolidForeground;
                    if (s is XSSFCellStyle x) x.SetFillForegroundColor(new XSSFColor(new[] { value.R, value.G, value.B }));
                    else s.FillForegroundColor = idx;
                }));
            }
        }
    }

    public class Borders
    {
        readonly CellRange range;
        internal Borders(CellRange range) { this.range = range; }

        public void SetAllBorders(Color color, BorderLineStyle style)
        {
            var wb = range.Ws.Wb;
            // color is used only for .xls workbooks. In .xlsx ones every border comes out black
            // here, whereas DevExpress draws it in the given color.
            short idx = wb.Book is HSSFWorkbook ? wb.Indexed(color) : NPOI.HSSF.Util.HSSFColor.Black.Index;
            var b = style == BorderLineStyle.Thin ? BorderStyle.Thin : style == BorderLineStyle.Medium ? BorderStyle.Medium
                : style == BorderLineStyle.Thick ? BorderStyle.Thick : BorderStyle.None;
            range.Each(c => wb.Restyle(c, "border" + color.ToArgb() + b, s =>
            {
                s.BorderLeft = s.BorderRight = s.BorderTop = s.BorderBottom = b;
                s.LeftBorderColor = s.RightBorderColor = s.TopBorderColor = s.BottomBorderColor = idx;
            }));
        }
    }

    public class SpreadsheetFont
    {
        readonly CellRange range;
        internal SpreadsheetFont(CellRange range) { this.range = range; }

        public bool Bold
        {
            get => CellRange.Get(range.Ws, range.Top, range.Left).CellStyle.GetFont(range.Ws.Wb.Book).IsBold;
            set
            {
                var wb = range.Ws.Wb;
                range.Each(c => wb.Restyle(c, "bold" + value, s => s.SetFont(wb.CopyFont(s, f => f.IsBold = value))));
            }
        }

        public Color Color
        {
            get
            {
                var wb = range.Ws.Wb;
                var f = CellRange.Get(range.Ws, range.Top, range.Left).CellStyle.GetFont(wb.Book);
                var rgb = wb.Book is HSSFWorkbook h ? h.GetCustomPalette().GetColor(f.Color)?.RGB : (f as XSSFFont)?.GetXSSFColor()?.RGB;
                return rgb == null ? Color.Black : Color.FromArgb(rgb[0], rgb[1], rgb[2]);
            }
            set
            {
                var wb = range.Ws.Wb;
                short idx = wb.Indexed(value);
                range.Each(c => wb.Restyle(c, "color" + value.ToArgb(), s => s.SetFont(wb.CopyFont(s, f =>
                {
                    if (f is XSSFFont x) x.SetColor(new XSSFColor(new[] { value.R, value.G, value.B }));
                    else f.Color = idx;
                }))));
            }
        }
    }

    public class Alignment
    {
        readonly CellRange range;
        internal Alignment(CellRange range) { this.range = range; }
        public SpreadsheetHorizontalAlignment Horizontal
        {
            get => (SpreadsheetHorizontalAlignment)(int)CellRange.Get(range.Ws, range.Top, range.Left).CellStyle.Alignment;
            set
            {
                var wb = range.Ws.Wb;
                var h = value == SpreadsheetHorizontalAlignment.Center ? HorizontalAlignment.Center
                    : value == SpreadsheetHorizontalAlignment.Left ? HorizontalAlignment.Left
                    : value == SpreadsheetHorizontalAlignment.Right ? HorizontalAlignment.Right : HorizontalAlignment.General;
                range.Each(c => wb.Restyle(c, "align" + h, s => s.Alignment = h));
            }
        }
    }

    /// <summary>Spanish-culture formula text to the English form NPOI parses.</summary>
    static class FormulaText
    {
        static readonly Dictionary<string, string> Names = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            ["SUMA"] = "SUM", ["REDONDEAR"] = "ROUND", ["TRUNCAR"] = "TRUNC", ["SI"] = "IF",
            ["PROMEDIO"] = "AVERAGE", ["ENTERO"] = "INT", ["HOY"] = "TODAY", ["DIAS360"] = "DAYS360"
        };

        internal static string ToNpoi(string formula)
        {
            string f = formula.Trim();
            if (f.StartsWith("=")) f = f.Substring(1);
            var parts = f.Split('"');            // even parts lie outside string literals
            for (int i = 0; i < parts.Length; i += 2)
            {
                string p = parts[i].Replace(';', ',');
                // DIAS(end;start) is Excel's DAYS, which NPOI does not know: end - start.
                p = Regex.Replace(p, @"\bDIAS\(([^,()]+),([^,()]+)\)", "(($1)-($2))", RegexOptions.IgnoreCase);
                parts[i] = Regex.Replace(p, @"\b([A-Za-z][A-Za-z0-9\.]*)\(", m =>
                    Names.TryGetValue(m.Groups[1].Value, out var en) ? en + "(" : m.Value);
            }
            return string.Join("\"", parts);
        }
    }

    /// <summary>Copies a workbook into one of the other format (values, formulas, styles, widths, merges).</summary>
    static class Convert
    {
        internal static IWorkbook Copy(IWorkbook from, IWorkbook to)
        {
            var styles = new Dictionary<short, ICellStyle>();
            var fmt = to.CreateDataFormat();
            for (int i = 0; i < from.NumberOfSheets; i++)
            {
                var s = from.GetSheetAt(i);
                var d = to.CreateSheet(s.SheetName);
                for (int m = 0; m < s.NumMergedRegions; m++) d.AddMergedRegion(s.GetMergedRegion(m));
                int maxCol = 0;
                for (int r = s.FirstRowNum; r <= s.LastRowNum; r++)
                {
                    var row = s.GetRow(r);
                    if (row == null) continue;
                    var nr = d.CreateRow(r);
                    nr.Height = row.Height;
                    maxCol = Math.Max(maxCol, row.LastCellNum);
                    foreach (var c in row.Cells)
                    {
                        var nc = nr.CreateCell(c.ColumnIndex);
                        nc.CellStyle = Style(from, to, c.CellStyle, styles, fmt);
                        switch (c.CellType)
                        {
                            case CellType.Formula: nc.SetCellFormula(c.CellFormula); break;
                            case CellType.Numeric: nc.SetCellValue(c.NumericCellValue); break;
                            case CellType.String: nc.SetCellValue(c.StringCellValue); break;
                            case CellType.Boolean: nc.SetCellValue(c.BooleanCellValue); break;
                        }
                    }
                }
                for (int c = 0; c < maxCol; c++) d.SetColumnWidth(c, s.GetColumnWidth(c));
            }
            return to;
        }

        static ICellStyle Style(IWorkbook from, IWorkbook to, ICellStyle s, Dictionary<short, ICellStyle> done, IDataFormat fmt)
        {
            if (done.TryGetValue(s.Index, out var n)) return n;
            n = to.CreateCellStyle();
            n.DataFormat = fmt.GetFormat(s.GetDataFormatString());
            n.Alignment = s.Alignment; n.VerticalAlignment = s.VerticalAlignment; n.WrapText = s.WrapText;
            n.BorderLeft = s.BorderLeft; n.BorderRight = s.BorderRight; n.BorderTop = s.BorderTop; n.BorderBottom = s.BorderBottom;
            n.FillPattern = s.FillPattern;
            var fill = Rgb(from, s.FillForegroundColorColor);
            if (fill != null) SetFill(to, n, fill);
            var f = s.GetFont(from);
            var nf = to.CreateFont();
            nf.FontName = f.FontName; nf.FontHeight = f.FontHeight; nf.IsBold = f.IsBold; nf.IsItalic = f.IsItalic;
            var fc = from is HSSFWorkbook h ? h.GetCustomPalette().GetColor(f.Color)?.RGB : (f as XSSFFont)?.GetXSSFColor()?.RGB;
            if (fc != null)
            {
                if (nf is XSSFFont xf) xf.SetColor(new XSSFColor(fc));
                else nf.Color = ((HSSFWorkbook)to).GetCustomPalette().FindSimilarColor(fc[0], fc[1], fc[2]).Indexed;
            }
            n.SetFont(nf);
            return done[s.Index] = n;
        }

        static byte[] Rgb(IWorkbook from, IColor c)
        {
            if (c is NPOI.HSSF.Util.HSSFColor h) return h.RGB.Length == 3 ? new[] { (byte)h.RGB[0], (byte)h.RGB[1], (byte)h.RGB[2] } : null;
            return (c as XSSFColor)?.RGB;
        }

        static void SetFill(IWorkbook to, ICellStyle n, byte[] rgb)
        {
            if (n is XSSFCellStyle x) x.SetFillForegroundColor(new XSSFColor(rgb));
            else n.FillForegroundColor = ((HSSFWorkbook)to).GetCustomPalette().FindSimilarColor(rgb[0], rgb[1], rgb[2]).Indexed;
        }
    }
}
