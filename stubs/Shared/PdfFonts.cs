// Helper shared (as linked source) by the stand-ins that write text with PDFsharp 6.2.4 (TSpdf,
// DevExpress.XtraReports). Not a stand-in itself: it resolves the font names the
// callers use (Helvetica, Times-Roman, Courier, Arial, ...) to TrueType files. Under Windows
// PDFsharp finds Arial/Times New Roman/Courier New itself; elsewhere (Mono on Linux) the files come
// from Debian's fonts-liberation2 (metric twins of Helvetica/Times/Courier) or, failing that,
// fonts-dejavu-core.
using System;
using System.IO;
using PdfSharp.Fonts;

namespace StandIns
{
    internal sealed class PdfFonts : IFontResolver
    {
        static readonly string[] Dirs = {
            "/usr/share/fonts/truetype/liberation2", "/usr/share/fonts/truetype/liberation",
            "/usr/share/fonts/truetype/dejavu",
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Windows), "Fonts") };

        // Per kind: file names (regular, bold, italic, bold italic) in the order they are tried.
        static readonly string[][] Sans = {
            new[] { "LiberationSans-Regular.ttf", "LiberationSans-Bold.ttf", "LiberationSans-Italic.ttf", "LiberationSans-BoldItalic.ttf" },
            new[] { "DejaVuSans.ttf", "DejaVuSans-Bold.ttf", "DejaVuSans-Oblique.ttf", "DejaVuSans-BoldOblique.ttf" },
            new[] { "arial.ttf", "arialbd.ttf", "ariali.ttf", "arialbi.ttf" } };
        static readonly string[][] Serif = {
            new[] { "LiberationSerif-Regular.ttf", "LiberationSerif-Bold.ttf", "LiberationSerif-Italic.ttf", "LiberationSerif-BoldItalic.ttf" },
            new[] { "DejaVuSerif.ttf", "DejaVuSerif-Bold.ttf", "DejaVuSerif-Italic.ttf", "DejaVuSerif-BoldItalic.ttf" },
            new[] { "times.ttf", "timesbd.ttf", "timesi.ttf", "timesbi.ttf" } };
        static readonly string[][] Mono = {
            new[] { "LiberationMono-Regular.ttf", "LiberationMono-Bold.ttf", "LiberationMono-Italic.ttf", "LiberationMono-BoldItalic.ttf" },
            new[] { "DejaVuSansMono.ttf", "DejaVuSansMono-Bold.ttf", "DejaVuSansMono-Oblique.ttf", "DejaVuSansMono-BoldOblique.ttf" },
            new[] { "cour.ttf", "courbd.ttf", "couri.ttf", "courbi.ttf" } };

        static readonly object Gate = new object();

        /// <summary>Installs the resolver once per process (the first stand-in to ask wins).</summary>
        public static void Ensure()
        {
            lock (Gate)
            {
                if (GlobalFontSettings.FontResolver != null || GlobalFontSettings.FallbackFontResolver != null) return;
                GlobalFontSettings.UseWindowsFontsUnderWindows = true;
                GlobalFontSettings.FallbackFontResolver = new PdfFonts();
            }
        }

        public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic)
        {
            string f = (familyName ?? "").ToLowerInvariant();
            string[][] kind = f.Contains("times") || f.Contains("serif") && !f.Contains("sans") ? Serif
                : f.Contains("courier") || f.Contains("mono") ? Mono : Sans;
            int style = (isBold ? 1 : 0) + (isItalic ? 2 : 0);
            foreach (var set in kind)
                foreach (var dir in Dirs)
                {
                    string p = Path.Combine(dir, set[style]);
                    if (File.Exists(p)) return new FontResolverInfo(p);
                    p = Path.Combine(dir, set[0]);
                    if (File.Exists(p)) return new FontResolverInfo(p, isBold, isItalic);
                }
            throw new InvalidOperationException("No TrueType font found for '" + familyName + "': install fonts-liberation2 or fonts-dejavu-core.");
        }

        public byte[] GetFont(string faceName) => File.ReadAllBytes(faceName);
    }
}
