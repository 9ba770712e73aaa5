// Stand-in for DevExpress.Pdf (v23.2) as tsPDFUtilsCore_de's Sellado.borrarFirmas calls it: PdfDocumentProcessor
// loads a file, clears the text drawn inside a rectangle of a page and saves the file. Done with
// PDFsharp 6.2.4: the page's content operators are read, text-showing operators whose start point
// falls inside the rectangle are dropped (images, vector graphics and annotations stay), and the
// content is written back.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using PdfSharp.Pdf.Content;
using PdfSharp.Pdf.Content.Objects;
using PdfSharp.Pdf.IO;
using Sharp = PdfSharp.Pdf;

namespace DevExpress.Pdf
{
    /// <summary>A rectangle in page points, origin at the bottom left.</summary>
    public class PdfRectangle
    {
        public PdfRectangle(double left, double bottom, double right, double top) { Left = left; Bottom = bottom; Right = right; Top = top; }
        public double Left { get; }
        public double Bottom { get; }
        public double Right { get; }
        public double Top { get; }
        internal bool Contains(double x, double y) => x >= Left && x <= Right && y >= Bottom && y <= Top;
    }

    public class PdfClearContentOptions
    {
        public bool ClearText { get; set; } = true;
        public bool ClearImages { get; set; } = true;
        public bool ClearAnnotations { get; set; } = true;
        public bool ClearGraphics { get; set; } = true;
    }

    public class PdfPageTreeObject
    {
        internal Sharp.PdfPage Page;
        /// <summary>The page's crop box, or its media box when it has none.</summary>
        public PdfRectangle CropBox
        {
            get
            {
                var r = Page.HasCropBox ? Page.CropBox : Page.MediaBox;
                return new PdfRectangle(r.X1, r.Y1, r.X2, r.Y2);
            }
        }
    }

    public class PdfPage : PdfPageTreeObject { }

    public class PdfDocument
    {
        public IList<PdfPage> Pages { get; internal set; }
    }

    public class PdfDocumentFacade
    {
        public IList<PdfPageFacade> Pages { get; internal set; }
    }

    public class PdfPageFacade
    {
        readonly Sharp.PdfPage page;
        internal PdfPageFacade(Sharp.PdfPage page) { this.page = page; }

        /// <summary>
        /// Removes the text whose start point lies in rect. Only text is removed by this stand-in;
        /// ClearImages/ClearGraphics/ClearAnnotations set to true are not honoured.
        /// </summary>
        public void ClearContent(PdfRectangle rect, PdfClearContentOptions options)
        {
            if (!options.ClearText) return;
            CSequence seq = ContentReader.ReadContent(page);
            var ctm = Matrix.Identity;
            var stack = new Stack<Matrix>();
            Matrix tm = Matrix.Identity, tlm = Matrix.Identity;
            double leading = 0;
            var drop = new List<COperator>();
            foreach (var op in Flatten(seq))
            {
                var a = op.Operands.OfType<CObject>().Select(Number).ToArray();
                switch (op.Name)
                {
                    case "q": stack.Push(ctm); break;
                    case "Q": if (stack.Count > 0) ctm = stack.Pop(); break;
                    case "cm": ctm = new Matrix(a) * ctm; break;
                    case "BT": tm = tlm = Matrix.Identity; break;
                    case "Tm": tm = tlm = new Matrix(a); break;
                    case "TL": leading = a[0]; break;
                    case "TD": leading = -a[1]; tm = tlm = Matrix.Translate(a[0], a[1]) * tlm; break;
                    case "Td": tm = tlm = Matrix.Translate(a[0], a[1]) * tlm; break;
                    case "T*": tm = tlm = Matrix.Translate(0, -leading) * tlm; break;
                    case "'": case "\"": case "Tj": case "TJ":
                        if (op.Name != "Tj" && op.Name != "TJ") tm = tlm = Matrix.Translate(0, -leading) * tlm;
                        var p = (tm * ctm).Apply(0, 0);
                        // Each text operator is kept or removed as a whole, judged only by its
                        // start point. A string that starts inside goes entirely, even where it
                        // runs past the rectangle, and one that starts outside stays. DevExpress
                        // clears what lies within the area instead.
                        if (rect.Contains(p.Item1, p.Item2)) drop.Add(op);
                        break;
                }
            }
            if (drop.Count == 0) return;
            Remove(seq, new HashSet<COperator>(drop));
            page.Contents.ReplaceContent(seq);
        }

        static IEnumerable<COperator> Flatten(CSequence seq)
        {
            foreach (var o in seq)
                if (o is COperator op) yield return op;
                else if (o is CSequence s) foreach (var x in Flatten(s)) yield return x;
        }

        // A dropped ' or " still moves to the next line, so it becomes T*.
        static void Remove(CSequence seq, HashSet<COperator> drop)
        {
            for (int i = seq.Count - 1; i >= 0; i--)
            {
                if (seq[i] is CSequence s) Remove(s, drop);
                else if (seq[i] is COperator op && drop.Contains(op))
                {
                    seq.RemoveAt(i);
                    if (op.Name == "'" || op.Name == "\"") seq.Insert(i, OpCodes.OperatorFromName("T*"));
                }
            }
        }

        static double Number(CObject o) => o is CInteger i ? i.Value : o is CReal r ? r.Value : 0;

        struct Matrix
        {
            double a, b, c, d, e, f;
            public Matrix(double[] v) { a = v[0]; b = v[1]; c = v[2]; d = v[3]; e = v[4]; f = v[5]; }
            public static Matrix Identity => new Matrix(new double[] { 1, 0, 0, 1, 0, 0 });
            public static Matrix Translate(double x, double y) => new Matrix(new double[] { 1, 0, 0, 1, x, y });
            public static Matrix operator *(Matrix m, Matrix n) => new Matrix(new[] {
                m.a * n.a + m.b * n.c, m.a * n.b + m.b * n.d, m.c * n.a + m.d * n.c, m.c * n.b + m.d * n.d,
                m.e * n.a + m.f * n.c + n.e, m.e * n.b + m.f * n.d + n.f });
            public Tuple<double, double> Apply(double x, double y) => Tuple.Create(x * a + y * c + e, x * b + y * d + f);
        }
    }

    public class PdfDocumentProcessor : IDisposable
    {
        Sharp.PdfDocument doc;
        public PdfDocument Document { get; private set; }
        public PdfDocumentFacade DocumentFacade { get; private set; }

        public void LoadDocument(string path)
        {
            doc = PdfSharp.Pdf.IO.PdfReader.Open(new MemoryStream(File.ReadAllBytes(path)), PdfDocumentOpenMode.Modify);
            var pages = doc.Pages.Cast<Sharp.PdfPage>().ToList();
            Document = new PdfDocument { Pages = pages.Select(p => new PdfPage { Page = p }).ToList() };
            DocumentFacade = new PdfDocumentFacade { Pages = pages.Select(p => new PdfPageFacade(p)).ToList() };
        }

        public void SaveDocument(string path) => doc.Save(path);

        public void Dispose() { doc?.Dispose(); doc = null; }
    }
}
