// Stand-in for TSpdf, the maker's iText-7-shaped PDF API: only the members that
// tsPDFUtilsCore_de's Sellado.cs and GestionParlamento's ucFirmaCertificadoFormacion.xaml.vb call. Pages are opened, stamped,
// copied and saved with PDFsharp 6.2.4; page text is read with PdfPig 0.1.16.
// Coordinates follow iText: points, origin at the bottom-left corner of the page.
using System;
using System.Collections.Generic;
using System.IO;
using PdfSharp.Drawing;
using PdfSharp.Pdf.IO;
using Sharp = PdfSharp.Pdf;

namespace TSpdf.Kernel.Geom
{
    public class Rectangle
    {
        readonly float x, y, w, h;
        public Rectangle(float x, float y, float width, float height) { this.x = x; this.y = y; w = width; h = height; }
        public float GetX() => x;
        public float GetY() => y;
        public float GetWidth() => w;
        public float GetHeight() => h;
    }
}

namespace TSpdf.Kernel.Colors
{
    public class DeviceRgb
    {
        public DeviceRgb(int r, int g, int b) { R = r; G = g; B = b; }
        internal int R, G, B;
    }
}

namespace TSpdf.Kernel.Font
{
    public class PdfFont
    {
        internal string Family; internal bool Bold, Italic;
    }

    public static class PdfFontFactory
    {
        /// <summary>Standard-14 names such as "Helvetica-BoldOblique" or "Times-Roman".</summary>
        public static PdfFont CreateFont(string fontProgram)
        {
            string[] parts = fontProgram.Split('-');
            string style = parts.Length > 1 ? parts[1] : "";
            return new PdfFont
            {
                Family = parts[0],
                Bold = style.Contains("Bold"),
                Italic = style.Contains("Oblique") || style.Contains("Italic")
            };
        }
    }
}

namespace TSpdf.Kernel.Pdf
{
    using TSpdf.Kernel.Geom;

    public class PdfReader
    {
        internal readonly byte[] Bytes;
        public PdfReader(string filename) { Bytes = File.ReadAllBytes(filename); }
        public PdfReader(Stream stream)
        {
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            Bytes = ms.ToArray();
        }
        public void Close() { }
    }

    public class PdfWriter
    {
        internal Stream Output;
        public PdfWriter(string filename) { Output = new FileStream(filename, FileMode.Create, FileAccess.Write); }
        public PdfWriter(Stream stream) { Output = stream; }
        /// <summary>Closes the output, as iText does when its document is closed.</summary>
        public void Close() { Output?.Dispose(); Output = null; }
    }

    public class PdfDocument
    {
        internal Sharp.PdfDocument Doc;
        readonly PdfReader reader;
        PdfWriter writer;
        readonly Dictionary<int, PdfPage> pages = new Dictionary<int, PdfPage>();
        UglyToad.PdfPig.PdfDocument text;

        public PdfDocument(PdfReader reader) : this(reader, null) { }

        public PdfDocument(PdfWriter writer) { this.writer = writer; Doc = new Sharp.PdfDocument(); }

        /// <summary>With a writer the document is opened for stamping, otherwise for reading and copying pages.</summary>
        public PdfDocument(PdfReader reader, PdfWriter writer)
        {
            StandIns.PdfFonts.Ensure();
            this.reader = reader; this.writer = writer;
            Doc = PdfSharp.Pdf.IO.PdfReader.Open(new MemoryStream(reader.Bytes),
                writer == null ? PdfDocumentOpenMode.Import : PdfDocumentOpenMode.Modify);
        }

        public int GetNumberOfPages() => Doc.PageCount;

        /// <summary>Page by number, from 1.</summary>
        public PdfPage GetPage(int pageNum)
        {
            if (!pages.TryGetValue(pageNum, out var p))
                pages[pageNum] = p = new PdfPage(this, Doc.Pages[pageNum - 1], pageNum);
            return p;
        }

        /// <summary>Appends pages pageFrom..pageTo (inclusive, from 1) to toDocument.</summary>
        public void CopyPagesTo(int pageFrom, int pageTo, PdfDocument toDocument)
        {
            for (int i = pageFrom; i <= pageTo; i++) toDocument.Doc.AddPage(Doc.Pages[i - 1]);
        }

        internal UglyToad.PdfPig.PdfDocument Text =>
            text ?? (text = UglyToad.PdfPig.PdfDocument.Open(reader.Bytes));

        /// <summary>Finishes drawing and, when there is a writer, saves to it and closes it.</summary>
        public void Close()
        {
            foreach (var p in pages.Values) p.ReleaseGraphics();
            if (writer != null)
            {
                Doc.Save(writer.Output, false);
                writer.Close();
                writer = null;
            }
            text?.Dispose(); text = null;
        }
    }

    public class PdfPage
    {
        internal readonly PdfDocument Owner;
        internal readonly Sharp.PdfPage Page;
        internal readonly int Number;
        XGraphics gfx;

        internal PdfPage(PdfDocument owner, Sharp.PdfPage page, int number) { Owner = owner; Page = page; Number = number; }

        public Rectangle GetPageSize() => new Rectangle(0, 0, (float)Page.Width.Point, (float)Page.Height.Point);

        /// <summary>The page's /Rotate (0, 90, 180 or 270: the viewer turns the page clockwise by it).</summary>
        public int GetRotation() => Page.Rotate;

        /// <summary>Page size with the page's /Rotate applied (width and height swap at 90 and 270).</summary>
        public Rectangle GetPageSizeWithRotation()
        {
            var r = GetPageSize();
            return Page.Rotate % 180 != 0 ? new Rectangle(0, 0, r.GetHeight(), r.GetWidth()) : r;
        }

        internal XGraphics Graphics => gfx ?? (gfx = XGraphics.FromPdfPage(Page, XGraphicsPdfPageOptions.Append));
        internal double Height => Page.Height.Point;
        internal void ReleaseGraphics() { gfx?.Dispose(); gfx = null; }
    }
}

namespace TSpdf.Kernel.Pdf.Extgstate
{
    public class PdfExtGState
    {
        internal float FillOpacity = 1;
        public PdfExtGState SetFillOpacity(float fillOpacity) { FillOpacity = fillOpacity; return this; }
    }
}

namespace TSpdf.Kernel.Pdf.Canvas
{
    using TSpdf.Kernel.Pdf.Extgstate;

    public class PdfCanvas
    {
        internal readonly PdfPage Page;
        internal float FillOpacity = 1;
        public PdfCanvas(PdfPage page) { Page = page; }
        public PdfCanvas BeginText() => this;
        /// <summary>Ends the drawing on the page, so that the next canvas on it starts afresh.</summary>
        public PdfCanvas EndText() { Page.ReleaseGraphics(); return this; }
        public PdfCanvas SetExtGState(PdfExtGState extGState) { FillOpacity = extGState.FillOpacity; return this; }
    }
}

namespace TSpdf.Kernel.Pdf.Canvas.Parser
{
    using System.Linq;

    public static class PdfTextExtractor
    {
        /// <summary>The page's text in reading order, words separated by spaces, lines by new lines.</summary>
        public static string GetTextFromPage(PdfPage page)
        {
            var p = page.Owner.Text.GetPage(page.Number);
            return UglyToad.PdfPig.DocumentLayoutAnalysis.TextExtractor.ContentOrderTextExtractor.GetText(p);
        }
    }
}

namespace TSpdf.IO.Image
{
    public class ImageData
    {
        internal byte[] Bytes;
    }

    public static class ImageDataFactory
    {
        public static ImageData Create(byte[] bytes) => new ImageData { Bytes = bytes };
    }
}

namespace TSpdf.Layout.Properties
{
    public enum TextAlignment { LEFT, CENTER, RIGHT, JUSTIFIED, JUSTIFIED_ALL }
}

namespace TSpdf.Layout.Element
{
    using TSpdf.IO.Image;

    public class Image
    {
        internal readonly XImage XImage;
        internal float Width, Height, X, Y;
        internal double Angle;

        public Image(ImageData img)
        {
            XImage = XImage.FromStream(new MemoryStream(img.Bytes));
            Width = XImage.PixelWidth; Height = XImage.PixelHeight;
        }

        /// <summary>Scales keeping the aspect ratio so that the image fits in fitWidth x fitHeight points.</summary>
        public Image ScaleToFit(float fitWidth, float fitHeight)
        {
            float s = Math.Min(fitWidth / Width, fitHeight / Height);
            Width *= s; Height *= s;
            return this;
        }

        /// <summary>Bottom-left corner of the image, in points from the bottom-left of the page.</summary>
        public Image SetFixedPosition(float left, float bottom) { X = left; Y = bottom; return this; }

        /// <summary>Counter-clockwise, in radians, about the bottom-left corner.</summary>
        public Image SetRotationAngle(double radAngle) { Angle = radAngle; return this; }
    }
}

namespace TSpdf.Layout
{
    using TSpdf.Kernel.Colors;
    using TSpdf.Kernel.Font;
    using TSpdf.Kernel.Pdf;
    using TSpdf.Kernel.Pdf.Canvas;
    using TSpdf.Layout.Element;
    using TSpdf.Layout.Properties;

    public class Document
    {
        readonly PdfDocument pdf;
        public Document(PdfDocument pdfDoc) { pdf = pdfDoc; }
        public void Close() => pdf.Close();
    }

    public class Canvas
    {
        readonly PdfCanvas canvas;
        PdfFont font = PdfFontFactory.CreateFont("Helvetica");
        float fontSize = 12;
        DeviceRgb color = new DeviceRgb(0, 0, 0);

        public Canvas(PdfCanvas pdfCanvas, Kernel.Geom.Rectangle rootArea, bool immediateFlush) { canvas = pdfCanvas; }

        public Canvas SetFont(PdfFont font) { this.font = font; return this; }
        public Canvas SetFontSize(float fontSize) { this.fontSize = fontSize; return this; }
        public Canvas SetFontColor(DeviceRgb fontColor) { color = fontColor; return this; }
        bool underline;
        public Canvas SetUnderline() { underline = true; return this; }

        /// <summary>
        /// Writes one line whose bottom lies on y; x is its left end, centre or right end as
        /// textAlign says. angle is counter-clockwise, in radians, about (x, y).
        /// </summary>
        public Canvas ShowTextAligned(string text, float x, float y, TextAlignment textAlign, float angle)
        {
            var g = canvas.Page.Graphics;
            var style = (font.Bold ? XFontStyleEx.Bold : 0) | (font.Italic ? XFontStyleEx.Italic : 0) | (underline ? XFontStyleEx.Underline : 0);
            var xf = new XFont(font.Family, fontSize, style);
            var brush = new XSolidBrush(XColor.FromArgb((int)Math.Round(Math.Max(0, Math.Min(1, canvas.FillOpacity)) * 255), color.R, color.G, color.B));
            var at = new XPoint(x, canvas.Page.Height - y);
            var state = g.Save();
            if (angle != 0) g.RotateAtTransform(-angle * 180 / Math.PI, at);
            var format = textAlign == TextAlignment.RIGHT ? XStringFormats.BottomRight
                : textAlign == TextAlignment.CENTER ? XStringFormats.BottomCenter : XStringFormats.BottomLeft;
            g.DrawString(text ?? "", xf, brush, at, format);
            g.Restore(state);
            return this;
        }

        public Canvas Add(Image image)
        {
            var g = canvas.Page.Graphics;
            var corner = new XPoint(image.X, canvas.Page.Height - image.Y);
            var state = g.Save();
            if (image.Angle != 0) g.RotateAtTransform(-image.Angle * 180 / Math.PI, corner);
            g.DrawImage(image.XImage, corner.X, corner.Y - image.Height, image.Width, image.Height);
            g.Restore(state);
            return this;
        }
    }
}
