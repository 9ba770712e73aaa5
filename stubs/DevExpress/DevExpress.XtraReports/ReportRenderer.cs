// Part of the DevExpress.XtraReports stand-in: reads report layouts and renders reports.
//
// LAYOUT FORMAT (the stand-in's own plain XML; the templates kept in PLANTILLAS/FICHEROS use it).
// Each element is a class of DevExpress.XtraReports.UI (or Parameter) and each attribute one of its
// properties, written as the designer files set them:
//   <XtraReport PageWidth="827" PageHeight="1169" Margins="40,40,40,40" Font="Arial,9">
//     <Parameter Name="nombre" Type="System.String" />            (report.Parameters)
//     <TopMarginBand HeightF="40"> controls </TopMarginBand>       (printed on every page)
//     <GroupHeaderBand HeightF="20" RepeatEveryPage="true"> ... </GroupHeaderBand>  (once per level)
//     <DetailBand HeightF="20"> ... </DetailBand>                   (once per data row)
//     <DetailReportBand DataMember="Detalles"> bands </DetailReportBand>  (per item of a collection of the row)
//     <GroupFooterBand/> <ReportFooterBand/> <BottomMarginBand/>
//   </XtraReport>
// Controls: XRLabel, XRPageInfo, XRLine, XRPictureBox (Image = base64 PNG/JPEG), XRTable > XRTableRow >
// XRTableCell (widths and heights by Weight). Control attributes: LocationFloat="x,y", SizeF="w,h",
// Font="Name,size[,Bold]", TextAlignment="TopRight", Borders="Left, Top", Padding="l,r,t,b",
// ForeColor/BackColor (names or #RRGGBB), Text. Text may hold [Field.Path] (a property path of
// the data row; inside a DetailReportBand the path may start with its DataMember), and
// [Parameters.Name] or [?Name] (a parameter's value). A child <XRBinding PropertyName="Text"
// DataMember="Field" FormatString="{0:N2}"/> (or Parameter="Name") binds the text as the designer's
// XRBinding does (in an XRPictureBox, <XRBinding PropertyName="ImageSource" DataMember="Field"/> draws the image
// bytes of the field); a child <XRSummary Running="Group" FormatString="{0:N2}"/> makes it the sum of
// that field over the rows of the level. Sizes are in report units: hundredths of an inch, or
// tenths of a millimetre with ReportUnit="TenthsOfAMillimeter"; font sizes in points.
// Not done by this stand-in: FormattingRule conditions, grouping by GroupField, CanGrow.
//
// Rendering: a layout pass places bands on pages, then PDFsharp 6.2.4 draws them (ExportToPdf);
// ExportToRtf writes the same texts, one paragraph per band line, a page break per page.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using DevExpress.Drawing;
using DevExpress.Utils;
using DevExpress.XtraPrinting;
using DevExpress.XtraReports.Parameters;
using PdfSharp.Drawing;
using PdfSharp.Drawing.Layout;

namespace DevExpress.XtraReports.UI
{
    static class ReportLayout
    {
        internal static XtraReport Read(Stream stream)
        {
            var root = XDocument.Load(stream).Root;
            var report = new XtraReport();
            Fill(report, root, report);
            return report;
        }

        static void Fill(object target, XElement e, XtraReport report)
        {
            foreach (var a in e.Attributes())
            {
                if (target is XRBinding b && a.Name.LocalName == "Parameter")
                { b.Parameter = report.Parameters.First(p => p.Name == a.Value); continue; }
                var prop = target.GetType().GetProperty(a.Name.LocalName)
                    ?? throw new FormatException("Unknown layout attribute " + e.Name.LocalName + "." + a.Name.LocalName);
                prop.SetValue(target, Parse(a.Value, prop.PropertyType));
            }
            foreach (var c in e.Elements())
            {
                var type = typeof(XtraReport).Assembly.GetTypes().FirstOrDefault(t => t.Name == c.Name.LocalName && !t.IsAbstract)
                    ?? throw new FormatException("Unknown layout element " + c.Name.LocalName);
                var child = Activator.CreateInstance(type);
                Fill(child, c, report);
                switch (child)
                {
                    case Parameter p: report.Parameters.Add(p); break;
                    case XRBinding b: ((XRControl)target).DataBindings.Add(b); break;
                    case XRSummary s: ((XRControl)target).Summary = s; break;
                    case Band band when target is XtraReport r: r.Bands.Add(band); break;
                    case Band band when target is DetailReportBand d: d.Bands.Add(band); break;
                    case XRTableRow row: ((XRTable)target).Rows.Add(row); break;
                    case XRTableCell cell: ((XRTableRow)target).Cells.Add(cell); break;
                    case XRControl control: ((XRControl)target).Controls.Add(control); break;
                }
            }
        }

        static float[] Numbers(string s) => s.Split(',').Select(x => float.Parse(x.Trim(), CultureInfo.InvariantCulture)).ToArray();

        static object Parse(string v, Type t)
        {
            if (t == typeof(string) || t == typeof(object)) return v;
            if (t.IsEnum) return Enum.Parse(t, v);
            if (t == typeof(PointFloat)) { var n = Numbers(v); return new PointFloat(n[0], n[1]); }
            if (t == typeof(SizeF)) { var n = Numbers(v); return new SizeF(n[0], n[1]); }
            if (t == typeof(DXMargins)) { var n = Numbers(v); return new DXMargins(n[0], n[1], n[2], n[3]); }
            if (t == typeof(PaddingInfo)) { var n = Numbers(v); return new PaddingInfo((int)n[0], (int)n[1], (int)n[2], (int)n[3], 100); }
            if (t == typeof(Color)) return ColorTranslator.FromHtml(v);
            if (t == typeof(Type)) return Type.GetType(v, true);
            if (t == typeof(Image)) return Image.FromStream(new MemoryStream(Convert.FromBase64String(v)));
            if (t == typeof(DXFont))
            {
                var p = v.Split(',');
                return new DXFont(p[0].Trim(), float.Parse(p[1], CultureInfo.InvariantCulture),
                    p.Length > 2 ? (DXFontStyle)Enum.Parse(typeof(DXFontStyle), p[2]) : DXFontStyle.Regular);
            }
            return Convert.ChangeType(v, t, CultureInfo.InvariantCulture);
        }
    }

    static class ReportRenderer
    {
        /// <summary>The data of a band: its row, the rows of its level (for summaries), the member it came from.</summary>
        class Ctx
        {
            public object Row; public IList Rows; public string Member; public Ctx Parent;
        }

        class Placed { public Band Band; public float Y; public Ctx Ctx; }

        class Layout
        {
            readonly XtraReport r;
            public readonly float U, Width, Height, Left, Top, Bottom;
            public readonly List<List<Placed>> Pages = new List<List<Placed>>();
            float y;
            Placed repeat;

            public Layout(XtraReport report)
            {
                r = report;
                U = r.ReportUnit == ReportUnit.TenthsOfAMillimeter ? 72f / 254 : 0.72f;
                Width = r.PageWidth * U; Height = r.PageHeight * U;
                if (r.Landscape && Width < Height) { var t = Width; Width = Height; Height = t; }
                Left = r.Margins.Left * U; Top = r.Margins.Top * U; Bottom = Height - r.Margins.Bottom * U;
                NewPage();
                PrintLevel(r.Bands, Rows(r.DataSource), null, null);
            }

            void NewPage()
            {
                Pages.Add(new List<Placed>());
                y = Top;
                if (repeat != null) Place(repeat.Band, repeat.Ctx);
            }

            void PrintLevel(IEnumerable<Band> bands, IList rows, Ctx parent, string member)
            {
                var level = new Ctx { Rows = rows, Member = member, Parent = parent, Row = rows.Count > 0 ? rows[0] : null };
                var header = bands.OfType<GroupHeaderBand>().FirstOrDefault();
                if (header != null)
                {
                    Place(header, level);
                    if (header.RepeatEveryPage) repeat = new Placed { Band = header, Ctx = level };
                }
                var detail = bands.OfType<DetailBand>().FirstOrDefault();
                foreach (var row in rows)
                {
                    var ctx = new Ctx { Row = row, Rows = rows, Member = member, Parent = parent };
                    Place(detail, ctx);
                    foreach (var d in bands.OfType<DetailReportBand>().OrderBy(b => b.Level))
                    {
                        string m = d.DataMember ?? "";
                        string rel = member != null && m.StartsWith(member + ".") ? m.Substring(member.Length + 1) : m;
                        var list = d.DataSource != null ? Rows(d.DataSource) : Rows(rel == "" ? null : Path(row, rel, out _));
                        PrintLevel(d.Bands, list, ctx, m);
                    }
                }
                repeat = null;
                var last = new Ctx { Rows = rows, Member = member, Parent = parent, Row = rows.Count > 0 ? rows[rows.Count - 1] : null };
                Place(bands.OfType<GroupFooterBand>().FirstOrDefault(), last);
                Place(bands.OfType<ReportFooterBand>().FirstOrDefault(), last);
            }

            void Place(Band band, Ctx ctx)
            {
                if (band == null || !band.Visible || !band.RaiseBeforePrint()) return;
                float h = band.HeightF * U;
                var page = Pages[Pages.Count - 1];
                bool onlyRepeated = page.Count == 1 && repeat != null && page[0].Band == repeat.Band;
                if (page.Count > 0 && !onlyRepeated && (band.PageBreak == PageBreak.BeforeBand || y + h > Bottom)) NewPage();
                Pages[Pages.Count - 1].Add(new Placed { Band = band, Y = y, Ctx = ctx });
                y += h;
                if (band.PageBreak == PageBreak.AfterBand) NewPage();
            }
        }

        static IList Rows(object ds)
        {
            if (ds is DataAccess.ObjectBinding.ObjectDataSource o) ds = o.DataSource;
            if (ds == null || ds is Type) return new object[] { null };
            if (ds is IEnumerable e && !(ds is string)) return e.Cast<object>().ToList();
            return new[] { ds };
        }

        static object Path(object row, string path, out bool found)
        {
            found = true;
            foreach (var part in path.Split('.'))
            {
                if (row == null) return null;
                var t = row.GetType();
                var p = t.GetProperty(part, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
                if (p != null) { row = p.GetValue(row); continue; }
                var f = t.GetField(part, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
                if (f != null) { row = f.GetValue(row); continue; }
                found = false;
                return null;
            }
            return row;
        }

        /// <summary>A field path, relative to the row of the level whose member starts it, else to the row or its parents.</summary>
        static object Field(Ctx ctx, string path)
        {
            for (var c = ctx; c != null; c = c.Parent)
                if (c.Member != null && path.StartsWith(c.Member + ".", StringComparison.OrdinalIgnoreCase))
                    return Path(c.Row, path.Substring(c.Member.Length + 1), out _);
            for (var c = ctx; c != null; c = c.Parent)
            {
                var v = Path(c.Row, path, out bool found);
                if (found) return v;
            }
            return null;
        }

        static string Format(string format, object value) =>
            value == null ? "" : string.IsNullOrEmpty(format) ? Convert.ToString(value) : string.Format(format, value);

        static string Text(XRControl c, Ctx ctx, XtraReport r)
        {
            // Only the DateTime kind is computed, from the clock at render time; other PageInfo
            // kinds, such as page numbers, fall through to the control's Text or bindings, whereas
            // DevExpress prints the page number there.
            if (c is XRPageInfo pi && pi.PageInfo == PageInfo.DateTime) return Format(pi.Format, DateTime.Now);
            var b = c.DataBindings.FirstOrDefault(x => x.PropertyName == "Text");
            if (b == null)
                return Regex.Replace(c.Text ?? "", @"\[([^\]]+)\]", m =>
                {
                    string name = m.Groups[1].Value;
                    if (name.StartsWith("?") || name.StartsWith("Parameters."))
                        return Format(null, r.Parameters.FirstOrDefault(p => p.Name == name.Substring(name.IndexOf(name[0] == '?' ? '?' : '.') + 1))?.Value);
                    return Format(null, Field(ctx, name));
                });
            if (b.Parameter != null) return Format(b.FormatString, b.Parameter.Value);
            // Every running mode (Group, Page, Report) sums the bound field over all rows of the
            // current level, so a page summary covers the whole level rather than one page as in
            // DevExpress; no summary function is read, only a sum is made.
            if (c.Summary != null && c.Summary.Running != SummaryRunning.None)
            {
                decimal sum = 0;
                foreach (var row in ctx.Rows)
                {
                    var v = Field(new Ctx { Row = row, Member = ctx.Member, Parent = ctx.Parent, Rows = ctx.Rows }, b.DataMember);
                    if (v != null) sum += Convert.ToDecimal(v);
                }
                return Format(c.Summary.FormatString ?? b.FormatString, sum);
            }
            return Format(b.FormatString, Field(ctx, b.DataMember));
        }

        internal static void ToPdf(XtraReport r, Stream output)
        {
            StandIns.PdfFonts.Ensure();
            var layout = new Layout(r);
            var doc = new PdfSharp.Pdf.PdfDocument();
            var top = r.Bands.OfType<TopMarginBand>().FirstOrDefault();
            var bottom = r.Bands.OfType<BottomMarginBand>().FirstOrDefault();
            var font = r.Font ?? new DXFont("Arial", 9.75f);
            foreach (var page in layout.Pages)
            {
                var p = doc.AddPage();
                p.Width = XUnit.FromPoint(layout.Width); p.Height = XUnit.FromPoint(layout.Height);
                using (var g = XGraphics.FromPdfPage(p))
                {
                    var first = page.FirstOrDefault()?.Ctx;
                    if (top != null) DrawBand(g, layout, r, top, 0, first, font);
                    foreach (var pl in page) DrawBand(g, layout, r, pl.Band, pl.Y, pl.Ctx, font);
                    if (bottom != null) DrawBand(g, layout, r, bottom, layout.Bottom, first, font);
                }
            }
            doc.Save(output, false);
        }

        static void DrawBand(XGraphics g, Layout l, XtraReport r, Band band, float y, Ctx ctx, DXFont font)
        {
            foreach (var c in band.Controls) Draw(g, l, r, c, l.Left, y, ctx ?? new Ctx { Rows = new object[0] }, band.Font ?? font);
        }

        static void Draw(XGraphics g, Layout l, XtraReport r, XRControl c, float ox, float oy, Ctx ctx, DXFont font)
        {
            if (!c.Visible) return;
            var rect = new XRect(ox + c.LocationFloat.X * l.U, oy + c.LocationFloat.Y * l.U, c.SizeF.Width * l.U, c.SizeF.Height * l.U);
            font = c.Font ?? font;
            switch (c)
            {
                case XRTable t:
                    double total = t.Rows.Sum(x => x.Weight), top = rect.Top;
                    foreach (var row in t.Rows)
                    {
                        double h = rect.Height * row.Weight / total, cw = row.Cells.Sum(x => x.Weight), left = rect.Left;
                        foreach (var cell in row.Cells)
                        {
                            var cr = new XRect(left, top, rect.Width * cell.Weight / cw, h);
                            DrawText(g, cell, cr, Text(cell, ctx, r), cell.Font ?? row.Font ?? font);
                            DrawBorders(g, cell.Borders != BorderSide.None ? cell.Borders : t.Borders, cell.BorderWidth, cr);
                            left += cr.Width;
                        }
                        top += h;
                    }
                    return;
                case XRPictureBox pb when Picture(pb, ctx) is Image image:
                    var ms = new MemoryStream();
                    image.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                    var img = XImage.FromStream(ms);
                    var ir = rect;
                    // Only ZoomImage and Squeeze are scaled to fit; every other Sizing, Normal
                    // included, stretches the image to the control's rectangle, whereas DevExpress
                    // draws a Normal image at its own size from the top-left corner.
                    if (pb.Sizing == ImageSizeMode.ZoomImage || pb.Sizing == ImageSizeMode.Squeeze)
                    {
                        double s = Math.Min(rect.Width / img.PixelWidth, rect.Height / img.PixelHeight);
                        if (pb.Sizing == ImageSizeMode.Squeeze) s = Math.Min(s, 0.75);
                        ir = new XRect(rect.Left, rect.Top, img.PixelWidth * s, img.PixelHeight * s);
                    }
                    g.DrawImage(img, ir);
                    break;
                case XRLine _:
                    // Always a black horizontal line through the middle of the control; unlike
                    // DevExpress, which draws by LineDirection, ForeColor and LineWidth, none of
                    // these are read here.
                    g.DrawLine(XPens.Black, rect.Left, rect.Top + rect.Height / 2, rect.Right, rect.Top + rect.Height / 2);
                    break;
                case XRLabel lb:
                    DrawText(g, lb, rect, Text(lb, ctx, r), font);
                    break;
            }
            DrawBorders(g, c.Borders, c.BorderWidth, rect);
            foreach (var child in c.Controls) Draw(g, l, r, child, (float)rect.Left, (float)rect.Top, ctx, font);
        }

        /// <summary>A picture box's image: its Image, or the field its ImageSource binding names (image bytes, as a photo is stored).</summary>
        static Image Picture(XRPictureBox pb, Ctx ctx)
        {
            var b = pb.DataBindings.FirstOrDefault(x => x.PropertyName == "ImageSource");
            if (b == null) return pb.Image;
            var v = Field(ctx, b.DataMember);
            return v is byte[] bytes && bytes.Length > 0 ? Image.FromStream(new MemoryStream(bytes)) : v as Image;
        }

        static void DrawText(XGraphics g, XRControl c, XRect rect, string text, DXFont font)
        {
            if (!c.BackColor.IsEmpty && c.BackColor.A > 0)
                g.DrawRectangle(new XSolidBrush(XColor.FromArgb(c.BackColor.ToArgb())), rect);
            if (string.IsNullOrEmpty(text)) return;
            float k = 72f / (c.Dpi > 0 ? c.Dpi : 100);
            var inner = new XRect(rect.Left + c.Padding.Left * k, rect.Top + c.Padding.Top * k,
                Math.Max(1, rect.Width - (c.Padding.Left + c.Padding.Right) * k), Math.Max(1, rect.Height - (c.Padding.Top + c.Padding.Bottom) * k));
            // Only bold and italic carry over to the PDF font; underline and strikeout, which
            // DevExpress draws, are dropped.
            var style = (font.Bold ? XFontStyleEx.Bold : 0) | (font.Italic ? XFontStyleEx.Italic : 0);
            var xf = new XFont(font.Name, font.Size, style);
            var brush = new XSolidBrush(c.ForeColor.IsEmpty ? XColors.Black : XColor.FromArgb(c.ForeColor.ToArgb()));
            string a = c.TextAlignment.ToString();
            if (text.Contains("\n") || g.MeasureString(text, xf).Width > inner.Width)
            {
                var tf = new XTextFormatter(g)
                {
                    Alignment = a.EndsWith("Right") ? XParagraphAlignment.Right : a.EndsWith("Center") ? XParagraphAlignment.Center : XParagraphAlignment.Left
                };
                tf.DrawString(text.Replace("\r", ""), xf, brush, inner, XStringFormats.TopLeft);
                return;
            }
            var f = new XStringFormat
            {
                Alignment = a.EndsWith("Right") ? XStringAlignment.Far : a.EndsWith("Center") ? XStringAlignment.Center : XStringAlignment.Near,
                LineAlignment = a.StartsWith("Bottom") ? XLineAlignment.Far : a.StartsWith("Middle") ? XLineAlignment.Center : XLineAlignment.Near
            };
            g.DrawString(text, xf, brush, inner, f);
        }

        static void DrawBorders(XGraphics g, BorderSide sides, float width, XRect r)
        {
            if (sides == BorderSide.None) return;
            // Borders are always drawn black here; the control's BorderColor, which DevExpress
            // uses, is not read.
            var pen = new XPen(XColors.Black, Math.Max(0.25, width * 0.75));
            if ((sides & BorderSide.Left) != 0) g.DrawLine(pen, r.Left, r.Top, r.Left, r.Bottom);
            if ((sides & BorderSide.Right) != 0) g.DrawLine(pen, r.Right, r.Top, r.Right, r.Bottom);
            if ((sides & BorderSide.Top) != 0) g.DrawLine(pen, r.Left, r.Top, r.Right, r.Top);
            if ((sides & BorderSide.Bottom) != 0) g.DrawLine(pen, r.Left, r.Bottom, r.Right, r.Bottom);
        }

        /// <summary>The report's texts, line by line (controls of a band at the same height joined by tabs), a page break per page.</summary>
        internal static void ToRtf(XtraReport r, Stream output)
        {
            var layout = new Layout(r);
            var sb = new StringBuilder(@"{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\fs20 ");
            for (int i = 0; i < layout.Pages.Count; i++)
            {
                if (i > 0) sb.Append(@"\page ");
                foreach (var pl in layout.Pages[i])
                {
                    var cells = new List<Tuple<float, float, string>>();
                    // Only label and table-cell texts reach the RTF; pictures, lines, borders,
                    // colours and fonts are dropped, unlike the DevExpress RTF export, which keeps
                    // the layout.
                    Collect(pl.Band.Controls, 0, 0, pl.Ctx, r, cells);
                    foreach (var line in cells.GroupBy(x => x.Item1).OrderBy(x => x.Key))
                        sb.Append(Rtf(string.Join("\t", line.OrderBy(x => x.Item2).Select(x => x.Item3)))).Append(@"\par ");
                }
            }
            sb.Append("}");
            var bytes = Encoding.ASCII.GetBytes(sb.ToString());
            output.Write(bytes, 0, bytes.Length);
        }

        static void Collect(IEnumerable<XRControl> controls, float ox, float oy, Ctx ctx, XtraReport r, List<Tuple<float, float, string>> into)
        {
            foreach (var c in controls.Where(x => x.Visible))
            {
                float x = ox + c.LocationFloat.X, y = oy + c.LocationFloat.Y;
                if (c is XRTable t)
                    foreach (var row in t.Rows) { into.Add(Tuple.Create(y, x, string.Join("\t", row.Cells.Select(cell => Text(cell, ctx, r))))); y += 0.01f; }
                else if (c is XRLabel) into.Add(Tuple.Create(y, x, Text(c, ctx, r)));
                Collect(c.Controls, x, y, ctx, r, into);
            }
        }

        static string Rtf(string s)
        {
            var sb = new StringBuilder();
            foreach (char ch in s)
                if (ch == '\\' || ch == '{' || ch == '}') sb.Append('\\').Append(ch);
                else if (ch == '\t') sb.Append(@"\tab ");
                else if (ch == '\n') sb.Append(@"\line ");
                else if (ch == '\r') { }
                else if (ch > 127) sb.Append(@"\u").Append((int)(short)ch).Append('?');
                else sb.Append(ch);
            return sb.ToString();
        }
    }
}
