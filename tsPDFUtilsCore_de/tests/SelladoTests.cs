/*
 * Checks Sellado's stamping and helper functions end to end on PDFs built in memory with PdfPig's
 * PdfDocumentBuilder, then reads the results back with PdfPig to assert text, positions, images
 * and paths. MakePdf supplies A4 pages (595 x 842 pt) with one body line each, so any extra word
 * or image found comes from the stamping. File-based tests work in a fresh temporary directory or
 * temporary files and delete them at the end, and the date test swaps the thread culture and
 * restores it in a finally block.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using tsPDFUtilsCore_de;
using UglyToad.PdfPig.Content;
using UglyToad.PdfPig.Fonts.Standard14Fonts;
using UglyToad.PdfPig.Writer;
using Xunit;
using static tsPDFUtilsCore_de.Sellado;

public class SelladoTests
{
    /// <summary>
    /// Page n carries only "Cuerpo n" at (72, 400), which has no slash, so a word containing "/" on
    /// a stamped page can only be the page counter.
    /// </summary>
    static byte[] MakePdf(int pages)
    {
        var b = new PdfDocumentBuilder();
        var font = b.AddStandard14Font(Standard14Font.Helvetica);
        for (int i = 1; i <= pages; i++)
            b.AddPage(PageSize.A4).AddText("Cuerpo " + i, 12, new UglyToad.PdfPig.Core.PdfPoint(72, 400), font);
        return b.Build();
    }

    [Fact]
    public void NumeroDePaginaSoloEnLasPaginasPedidas()
    {
        // Top-right corner with right alignment: DistanciaDesdeX is measured from the right edge
        // and DistanciaDesdeY from the top, on pages 2 to 3 of 3.
        var texto = new TextoEnPdf
        {
            Fuente = FuenteEnum.HELVETICA, TamañoFuente = 10, Color = System.Drawing.Color.Black, Transparencia = 1,
            EsquinaReferencia = EsquinaEnum.SUPERIOR_DERECHA, Alineamiento = AlineamientoEnum.DERECHA,
            DistanciaDesdeX = 40, DistanciaDesdeY = 30, PaginaInicio = 2, PaginaFin = 3,
            TipoTexto = TipoTextoEnum.NUMERO_PAGINA_TOTAL_PAGINAS
        };
        var salida = SellaPDF(new MemoryStream(MakePdf(3)), new List<TextoEnPdf> { texto }, null);

        using (var pdf = UglyToad.PdfPig.PdfDocument.Open(salida))
        {
            Assert.Equal(3, pdf.NumberOfPages);
            // Page 1 lies before PaginaInicio, so no counter may appear there.
            Assert.DoesNotContain("/0003", pdf.GetPage(1).Text);
            for (int n = 2; n <= 3; n++)
            {
                Page page = pdf.GetPage(n);
                var word = page.GetWords().Single(w => w.Text.Contains("/"));
                // Page and total are each padded to four digits: page 2 of 3 gives 0002/0003.
                Assert.Equal(n.ToString("0000") + "/0003", word.Text);
                // Right-aligned 40 pt from the right edge, 30 pt below the top edge.
                Assert.InRange(word.BoundingBox.Right, page.Width - 44, page.Width - 36);
                Assert.InRange(word.BoundingBox.Bottom, page.Height - 36, page.Height - 24);
            }
        }
        // The caller's object keeps the last page's text.
        Assert.Equal("0003/0003", texto.Texto);
    }

    [Fact]
    public void QrDelTamanoPedidoEnSuPagina()
    {
        string dir = Path.Combine(Path.GetTempPath(), "sellado" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        string origen = Path.Combine(dir, "o.pdf"), destino = Path.Combine(dir, "d.pdf");
        File.WriteAllBytes(origen, MakePdf(2));
        // Anchored at the bottom-left corner: the image's bottom-left should land at (80, 32)
        // points, sized 50 x 50, on page 1 only.
        var qr = new QR
        {
            url = "https://example.org/validarCSV.aspx?csv=ABC123", urlGuardarImgQr = Path.Combine(dir, "qr.png"),
            colorFondo = System.Drawing.Color.White, colorFigura = System.Drawing.Color.Black,
            esquinaReferencia = EsquinaEnum.INFERIOR_IZQUIERDA, ejeX = 80, ejeY = 32,
            alturaImagen = 50, anchoImagen = 50, paginaInicio = 1, paginaFin = 1
        };
        var imagenes = new List<ImagenEnPdf>();

        SellaPDF(origen, destino, null, imagenes, qr);

        // SellaPDF adds the QR to the caller's list and writes the PNG it drew to urlGuardarImgQr
        // at the requested pixel size.
        Assert.Single(imagenes);
        using (var png = System.Drawing.Image.FromFile(qr.urlGuardarImgQr))
            Assert.Equal(new System.Drawing.Size(50, 50), png.Size);
        using (var pdf = UglyToad.PdfPig.PdfDocument.Open(destino))
        {
            var img = pdf.GetPage(1).GetImages().Single();
            // Precision 0 rounds both values to whole points before comparing.
            Assert.Equal(80, img.Bounds.Left, 0);
            Assert.Equal(32, img.Bounds.Bottom, 0);
            Assert.Equal(50, img.Bounds.Width, 0);
            Assert.Equal(50, img.Bounds.Height, 0);
            // Page 2 lies after paginaFin, so it must stay without images.
            Assert.Empty(pdf.GetPage(2).GetImages());
        }
        Directory.Delete(dir, true);
    }

    [Fact]
    public void BorrarFirmasQuitaSoloElTextoDelSextoInferior()
    {
        var b = new PdfDocumentBuilder();
        var font = b.AddStandard14Font(Standard14Font.Helvetica);
        var page = b.AddPage(PageSize.A4);   // 842 pt high: the band ends at 140.3
        page.AddText("Arriba", 12, new UglyToad.PdfPig.Core.PdfPoint(72, 700), font);
        // Baseline 100 lies inside the bottom sixth, so this word must go; "Borde" at 150 is just
        // above the band and must stay.
        page.AddText("Firmado", 12, new UglyToad.PdfPig.Core.PdfPoint(72, 100), font);
        page.AddText("Borde", 12, new UglyToad.PdfPig.Core.PdfPoint(72, 150), font);
        string origen = Path.GetTempFileName(), destino = Path.GetTempFileName();
        File.WriteAllBytes(origen, b.Build());

        borrarFirmas(origen, destino);

        // The words are sorted before comparing, so extraction order does not matter; only
        // "Arriba" and "Borde" may remain.
        using (var pdf = UglyToad.PdfPig.PdfDocument.Open(destino))
            Assert.Equal(new[] { "Arriba", "Borde" }, pdf.GetPage(1).GetWords().Select(w => w.Text).OrderBy(t => t).ToArray());
        File.Delete(origen); File.Delete(destino);
    }

    [Fact]
    public void DatosDeFechaYCadena()
    {
        // The part name matches regardless of case ("año", "AÑO", "DIA"), and the day comes
        // zero-padded to two digits.
        Assert.Equal("2024", devolverDatosFecha(new DateTime(2024, 1, 5), "año"));
        Assert.Equal("05", devolverDatosFecha(new DateTime(2024, 1, 5), "DIA"));
        var cultura = System.Threading.Thread.CurrentThread.CurrentCulture;
        // Repeating under de-DE checks that the results do not change with the thread's culture.
        System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
        try
        {
            Assert.Equal("2024", devolverDatosFecha(new DateTime(2024, 1, 5), "AÑO"));
            Assert.Equal("05", devolverDatosFecha(new DateTime(2024, 1, 5), "DIA"));
        }
        finally { System.Threading.Thread.CurrentThread.CurrentCulture = cultura; }
        // Words are counted from 1 and split on spaces; an index past the last word gives an empty
        // string.
        Assert.Equal("dos", devolverDatos("uno dos tres", 2));
        Assert.Equal("", devolverDatos("uno dos tres", 4));
    }
    // InferiorIzquierdaVisor: on a page shown turned by /Rotate 90 the QR goes at (80, 32) from the corner the viewer
    // sees at the bottom left (user space x = 595 - 32, y = 80), turned with the page so it reads upright.
    [Fact]
    public void QrEnLaEsquinaInferiorIzquierdaQueVeElLectorDeUnaPaginaGirada()
    {
        string dir = Path.Combine(Path.GetTempPath(), "sellado" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        string origen = Path.Combine(dir, "o.pdf"), destino = Path.Combine(dir, "d.pdf");
        // PDFsharp sets /Rotate 90 on the single page, so a viewer shows it turned to 842 x 595.
        var doc = PdfSharp.Pdf.IO.PdfReader.Open(new MemoryStream(MakePdf(1)), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify);
        doc.Pages[0].Elements.SetInteger("/Rotate", 90);
        doc.Save(origen);
        var qr = new QR
        {
            url = "https://example.org/validarCSV.aspx?csv=ABC123", urlGuardarImgQr = Path.Combine(dir, "qr.png"),
            colorFondo = System.Drawing.Color.White, colorFigura = System.Drawing.Color.Black,
            esquinaReferencia = EsquinaEnum.InferiorIzquierdaVisor, ejeX = 80, ejeY = 32,
            alturaImagen = 50, anchoImagen = 50, paginaInicio = 1, paginaFin = 1
        };

        SellaPDF(origen, destino, null, new List<ImagenEnPdf>(), qr);

        using (var pdf = UglyToad.PdfPig.PdfDocument.Open(destino))
        {
            // PdfPig gives positions as the viewer sees the turned page (842 x 595): an upright 50 x 50 square at (80, 32).
            var b = pdf.GetPage(1).GetImages().Single().Bounds;
            // Right 130 and Top 82 are 80 + 50 and 32 + 50: the square keeps its size and sits
            // upright in the viewer's frame.
            Assert.Equal(80, b.Left, 0);
            Assert.Equal(32, b.Bottom, 0);
            Assert.Equal(130, b.Right, 0);
            Assert.Equal(82, b.Top, 0);
        }
        Directory.Delete(dir, true);
    }

    [Fact]
    public void TextoSubrayado()
    {
        // HELVETICA_BOLD with TipoTexto Subrayado should give bold text at (100, 100) from the
        // bottom-left, with an underline.
        var texto = new TextoEnPdf
        {
            Texto = "Subrayado", Fuente = FuenteEnum.HELVETICA_BOLD, TamañoFuente = 10, Color = System.Drawing.Color.Black, Transparencia = 1,
            EsquinaReferencia = EsquinaEnum.INFERIOR_IZQUIERDA, DistanciaDesdeX = 100, DistanciaDesdeY = 100, PaginaInicio = 1, PaginaFin = 1,
            TipoTexto = TipoTextoEnum.Subrayado
        };
        var salida = SellaPDF(new MemoryStream(MakePdf(1)), new List<TextoEnPdf> { texto }, null);
        using (var pdf = UglyToad.PdfPig.PdfDocument.Open(salida))
        {
            var page = pdf.GetPage(1);
            Assert.Contains("Subrayado", page.Text);
            // The underline: a filled or stroked path just below the word's baseline.
            var w = page.GetWords().Single(x => x.Text == "Subrayado");
            // The underline must start less than 4 pt below the word's bottom and span over 80% of
            // its width, which sets it apart from other paths on the page.
            Assert.Contains(page.ExperimentalAccess.Paths, p => p.GetBoundingRectangle() is UglyToad.PdfPig.Core.PdfRectangle r
                && r.Bottom < w.BoundingBox.Bottom && r.Bottom > w.BoundingBox.Bottom - 4 && r.Width > w.BoundingBox.Width * 0.8);
        }
    }
}
