// Stand-in for the headless DevExpress.XtraRichEdit.RichEditControl (and
// DevExpress.XtraRichEdit.API.Native.MailMergeOptions/MergeMode) as GestionParlamento's
// CombinacionCorrespondencia/Utilidades.vb calls it: load a .docx, mail-merge it with a list of
// records (MERGEFIELD fields, one section per record) through DocumentFormat.OpenXml, and export
// the document's text to PDF with PDFsharp (paragraphs word-wrapped on pages of the document's size,
// a new page per section; tables as tab-separated lines) or print it with System.Drawing.Printing.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using DevExpress.XtraRichEdit.API.Native;
using PdfSharp.Drawing;

namespace DevExpress.XtraRichEdit.API.Native
{
    public enum MergeMode { NewParagraph = 0, NewSection = 1, JoinTables = 2 }

    public class MailMergeOptions
    {
        public object DataSource { get; set; }
        public MergeMode MergeMode { get; set; } = MergeMode.NewParagraph;
    }
}

namespace DevExpress.XtraRichEdit
{
    public enum DocumentFormat { Undefined = 0, PlainText = 1, Rtf = 2, Html = 3, OpenXml = 4 }

    public class RichEditControl : IDisposable
    {
        byte[] docx;

        public void Dispose() => docx = null;

        public void LoadDocument(Stream stream, DocumentFormat documentFormat)
        {
            // DevExpress also loads RTF, HTML and plain-text documents, but this stub accepts only
            // .docx and throws for any other format.
            if (documentFormat != DocumentFormat.OpenXml) throw new NotSupportedException("Only OpenXml (.docx) documents are handled.");
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            docx = ms.ToArray();
        }

        public MailMergeOptions CreateMailMergeOptions() => new MailMergeOptions();

        /// <summary>Writes to output one copy of the document per record, its merge fields filled from the record's properties.</summary>
        public void MailMerge(MailMergeOptions options, Stream output, DocumentFormat format)
        {
            // A DataTable or other list source that is not IEnumerable counts here as a single
            // record, and its own properties are looked up rather than its columns. DevExpress
            // reads the rows of such sources.
            var records = options.DataSource is IEnumerable e && !(options.DataSource is string) ? e.Cast<object>().ToList() : new List<object> { options.DataSource };
            var ms = new MemoryStream();
            ms.Write(docx, 0, docx.Length);
            using (var doc = WordprocessingDocument.Open(ms, true))
            {
                var body = doc.MainDocumentPart.Document.Body;
                var finalSection = body.Elements<SectionProperties>().LastOrDefault();
                var template = body.ChildElements.Where(x => !(x is SectionProperties)).Select(x => x.CloneNode(true)).ToList();
                foreach (var x in body.ChildElements.Where(x => !(x is SectionProperties)).ToList()) x.Remove();
                for (int i = 0; i < records.Count; i++)
                {
                    if (i > 0)
                    {
                        var sect = (SectionProperties)(finalSection?.CloneNode(true) ?? new SectionProperties());
                        // JoinTables is handled here like NewParagraph: an empty paragraph
                        // separates the records and no tables are joined, unlike in DevExpress.
                        if (options.MergeMode == MergeMode.NewSection)
                        {
                            sect.RemoveAllChildren<SectionType>();
                            sect.PrependChild(new SectionType { Val = SectionMarkValues.NextPage });
                            InsertBeforeSection(body, finalSection, new Paragraph(new ParagraphProperties(sect)));
                        }
                        else InsertBeforeSection(body, finalSection, new Paragraph());
                    }
                    foreach (var t in template)
                    {
                        var copy = t.CloneNode(true);
                        Merge(copy, records[i]);
                        InsertBeforeSection(body, finalSection, copy);
                    }
                }
                doc.MainDocumentPart.Document.Save();
            }
            // The format argument is ignored and the output is always the merged .docx package,
            // whereas DevExpress writes the merged document in the format asked for.
            var bytes = ms.ToArray();
            output.Write(bytes, 0, bytes.Length);
        }

        static void InsertBeforeSection(Body body, SectionProperties last, OpenXmlElement e)
        {
            if (last != null) body.InsertBefore(e, last); else body.AppendChild(e);
        }

        static string Value(object record, string instr)
        {
            var parts = instr.Trim().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            if (parts.Length < 2 || !parts[0].Equals("MERGEFIELD", StringComparison.OrdinalIgnoreCase)) return null;
            string name = parts[1].Trim('"');
            var p = record?.GetType().GetProperty(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
            // Field switches such as date or number formats are ignored here and the value comes
            // from Convert.ToString, while DevExpress applies those switches.
            return Convert.ToString(p?.GetValue(record)) ?? "";
        }

        static void Merge(OpenXmlElement root, object record)
        {
            foreach (var f in root.Descendants<SimpleField>().ToList())
            {
                string v = Value(record, f.Instruction?.Value ?? "");
                if (v == null) continue;
                var props = f.Descendants<RunProperties>().FirstOrDefault()?.CloneNode(true);
                var run = new Run();
                if (props != null) run.AppendChild(props);
                run.AppendChild(new Text(v) { Space = SpaceProcessingModeValues.Preserve });
                f.Parent.ReplaceChild(run, f);
            }
            // Complex fields: begin, instruction text, separate, result runs, end.
            var runs = root.Descendants<Run>().ToList();
            for (int i = 0; i < runs.Count; i++)
            {
                var begin = runs[i].GetFirstChild<FieldChar>();
                if (begin?.FieldCharType?.Value != FieldCharValues.Begin) continue;
                int j = i + 1; string instr = ""; Run result = null; var drop = new List<Run> { runs[i] };
                bool separated = false;
                for (; j < runs.Count; j++)
                {
                    var fc = runs[j].GetFirstChild<FieldChar>();
                    if (fc?.FieldCharType?.Value == FieldCharValues.End) { drop.Add(runs[j]); break; }
                    if (fc?.FieldCharType?.Value == FieldCharValues.Separate) { separated = true; drop.Add(runs[j]); continue; }
                    if (!separated) { instr += string.Concat(runs[j].Elements<FieldCode>().Select(x => x.Text)); drop.Add(runs[j]); }
                    else if (result == null) result = runs[j]; else drop.Add(runs[j]);
                }
                string v = Value(record, instr);
                if (v != null)
                {
                    if (result == null) { result = new Run(); drop[0].InsertAfterSelf(result); }
                    result.RemoveAllChildren<Text>();
                    result.AppendChild(new Text(v) { Space = SpaceProcessingModeValues.Preserve });
                    foreach (var d in drop) d.Remove();
                }
                i = j;
            }
        }

        public void ExportToPdf(string fileName) { using (var f = File.Create(fileName)) ExportToPdf(f); }

        public void ExportToPdf(Stream stream)
        {
            StandIns.PdfFonts.Ensure();
            var pages = Layout();
            var pdf = new PdfSharp.Pdf.PdfDocument();
            foreach (var page in pages)
            {
                var p = pdf.AddPage();
                p.Width = XUnit.FromPoint(page.Width); p.Height = XUnit.FromPoint(page.Height);
                using (var g = XGraphics.FromPdfPage(p))
                    foreach (var l in page.Lines)
                        g.DrawString(l.Text, Font(l), XBrushes.Black, l.X, l.Y, XStringFormats.TopLeft);
            }
            pdf.Save(stream, false);
        }

        public void Print() => PrintOn(null);

        public void ShowPrintDialog()
        {
            using (var dialog = new System.Windows.Forms.PrintDialog())
                if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK) PrintOn(dialog.PrinterSettings);
        }

        void PrintOn(System.Drawing.Printing.PrinterSettings settings)
        {
            var pages = Layout();
            int n = 0;
            using (var pd = new System.Drawing.Printing.PrintDocument())
            {
                if (settings != null) pd.PrinterSettings = settings;
                pd.PrintPage += (s, e) =>
                {
                    e.Graphics.PageUnit = System.Drawing.GraphicsUnit.Point;
                    foreach (var l in pages[n].Lines)
                        using (var f = new System.Drawing.Font("Arial", (float)l.Size, l.Bold ? System.Drawing.FontStyle.Bold : System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point))
                            e.Graphics.DrawString(l.Text, f, System.Drawing.Brushes.Black, (float)l.X, (float)l.Y);
                    e.HasMorePages = ++n < pages.Count;
                };
                pd.Print();
            }
        }

        class Line { public string Text; public double X, Y, Size; public bool Bold; }
        class Page { public double Width = 595, Height = 842; public List<Line> Lines = new List<Line>(); }

        /// <summary>
        /// Every line is drawn in Arial, regular or bold only. The document's fonts, italics,
        /// underline and colours are dropped, which DevExpress keeps in its output.
        /// </summary>
        static XFont Font(Line l) => new XFont("Arial", l.Size, l.Bold ? XFontStyleEx.Bold : XFontStyleEx.Regular);

        /// <summary>Places the document's paragraphs as word-wrapped lines on pages (sizes and margins from each section).</summary>
        List<Page> Layout()
        {
            var pages = new List<Page>();
            using (var doc = WordprocessingDocument.Open(new MemoryStream(docx), false))
            {
                var body = doc.MainDocumentPart.Document.Body;
                var measure = XGraphics.CreateMeasureContext(new XSize(2000, 2000), XGraphicsUnit.Point, XPageDirection.Downwards);
                // Only the body's top-level paragraphs and tables are laid out, so headers,
                // footers, images and table borders are not drawn, unlike in the DevExpress
                // export.
                var blocks = body.ChildElements.Where(x => x is Paragraph || x is Table).ToList();
                Page page = null; double y = 0, left = 72, top = 72, width = 451, bottom = 770;
                SectionProperties section = null;
                void NewPage()
                {
                    section = section ?? body.Elements<SectionProperties>().LastOrDefault();
                    page = new Page();
                    var size = section?.GetFirstChild<PageSize>();
                    var margin = section?.GetFirstChild<PageMargin>();
                    if (size?.Width != null) page.Width = size.Width.Value / 20.0;
                    if (size?.Height != null) page.Height = size.Height.Value / 20.0;
                    left = margin?.Left != null ? margin.Left.Value / 20.0 : 72;
                    top = margin?.Top != null ? margin.Top.Value / 20.0 : 72;
                    width = page.Width - left - (margin?.Right != null ? margin.Right.Value / 20.0 : 72);
                    bottom = page.Height - (margin?.Bottom != null ? margin.Bottom.Value / 20.0 : 72);
                    y = top;
                    pages.Add(page);
                }
                NewPage();
                foreach (var b in blocks)
                {
                    var paragraphs = b is Table t
                        ? t.Elements<TableRow>().Select(r => Tuple.Create(string.Join("\t", r.Elements<TableCell>().Select(c => c.InnerText)), (Paragraph)null))
                        : new[] { Tuple.Create(ParagraphText((Paragraph)b), (Paragraph)b) };
                    foreach (var pt in paragraphs)
                    {
                        var p = pt.Item2;
                        var runProps = p?.Descendants<RunProperties>().FirstOrDefault();
                        // One size and weight serve the whole paragraph, taken from its first
                        // run's properties, with 11 points when none is set. Styles are not read,
                        // whereas DevExpress formats each run on its own.
                        double size = runProps?.FontSize?.Val != null ? double.Parse(runProps.FontSize.Val.Value) / 2 : 11;
                        bool bold = runProps?.Bold != null && (runProps.Bold.Val == null || runProps.Bold.Val.Value);
                        var line = new Line { Size = size, Bold = bold };
                        var font = Font(line);
                        double lh = size * 1.2;
                        var jc = p?.ParagraphProperties?.Justification?.Val?.Value;
                        foreach (var text in Wrap(pt.Item1, font, width, measure))
                        {
                            if (y + lh > bottom) NewPage();
                            double w = measure.MeasureString(text, font).Width;
                            // Justified paragraphs come out left-aligned here, since only centre
                            // and right alignment are applied.
                            double x = jc == JustificationValues.Center ? left + (width - w) / 2 : jc == JustificationValues.Right ? left + width - w : left;
                            page.Lines.Add(new Line { Text = text, X = x, Y = y, Size = size, Bold = bold });
                            y += lh;
                        }
                        var sect = p?.ParagraphProperties?.GetFirstChild<SectionProperties>();
                        if (sect != null && b != blocks.Last()) { section = sect; NewPage(); }
                    }
                }
            }
            return pages;
        }

        static string ParagraphText(Paragraph p) =>
            string.Concat(p.Descendants().Select(e => e is Text t ? t.Text : e is TabChar ? "\t" : e is Break ? "\n" : ""));

        static IEnumerable<string> Wrap(string text, XFont font, double width, XGraphics g)
        {
            foreach (var para in text.Replace("\t", "    ").Split('\n'))
            {
                string line = "";
                foreach (var word in para.Split(' '))
                {
                    string next = line.Length == 0 ? word : line + " " + word;
                    if (line.Length > 0 && g.MeasureString(next, font).Width > width) { yield return line; line = word; }
                    else line = next;
                }
                yield return line;
            }
        }
    }
}
