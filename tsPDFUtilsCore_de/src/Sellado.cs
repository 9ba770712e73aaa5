/*
 * Stamps text, page counters, images and generated QR codes onto chosen page ranges of a PDF, and
 * separately clears text from the bottom band of every page. The SellaPDF overloads differ only in
 * how input and output are passed: those that take file paths or return a Stream build streams and
 * delegate to the Stream-to-Stream overload, which does the drawing. That overload walks pages
 * from 1, draws each text item whose page range covers the page, then each image.
 * calcularDistanciaX and calcularDistanciaY turn corner-relative offsets into page coordinates. A
 * QR is first rendered to a PNG file and then treated as one more image item.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using TSpdf.Kernel.Colors;
using TSpdf.Kernel.Font;
using TSpdf.Kernel.Geom;
using TSpdf.Kernel.Pdf;
using TSpdf.Kernel.Pdf.Canvas;
using TSpdf.Kernel.Pdf.Extgstate;
using TSpdf.IO.Image;
using TSpdf.Layout;
using TSpdf.Layout.Element;
using TSpdf.Layout.Properties;
using DevExpress.BarCodes;
using DevExpress.Drawing;
using System.IO;
using DevExpress.Pdf;
using PdfDocument = TSpdf.Kernel.Pdf.PdfDocument;
using PdfPage = TSpdf.Kernel.Pdf.PdfPage;
using PdfFont = TSpdf.Kernel.Font.PdfFont;

namespace tsPDFUtilsCore_de
{
    public class Sellado
    {


        #region Enum

        /// <summary>
        /// Esquina del pdf
        /// </summary>
        public enum EsquinaEnum
        {
            /// <summary>
            /// The numeric values matter: calcularDistanciaX and calcularDistanciaY receive the
            /// corner cast to int and compare it with these members cast the same way.
            /// </summary>
            INFERIOR_IZQUIERDA = 0,
            INFERIOR_DERECHA = 1,
            SUPERIOR_IZQUIERDA = 2,
            SUPERIOR_DERECHA = 3,
            InferiorIzquierdaVisor = 4 // bottom-left corner as the viewer shows a page turned by its /Rotate
        }

        /// <summary>
        /// Tipo de letra
        /// </summary>
        public enum FuenteEnum
        {
            /// <summary>
            /// devolverTipoFuente is passed the member's name from ToString, so renaming a member
            /// makes that font fall through to Times-Roman.
            /// </summary>
            COURIER = 0,
            COURIER_BOLD = 1,
            COURIER_BOLDOBLIQUE = 2,
            COURIER_OBLIQUE = 3,
            HELVETICA = 4,
            HELVETICA_BOLD = 5,
            HELVETICA_BOLDOBLIQUE = 6,
            HELVETICA_OBLIQUE = 7,
            SYMBOL = 8,
            TIMES_ROMAN = 9,
            TIMES_BOLD = 10,
            TIMES_BOLDITALIC = 11,
            TIMES_ITALIC = 12,
            ZAPFDINGBATS = 13
        }

        /// <summary>
        /// Alineacion del texto a treavés de la X
        /// </summary>
        public enum AlineamientoEnum
        {
            /// <summary>
            /// devolverAlineamiento receives these as int; a value outside 0–3 falls back to left
            /// alignment.
            /// </summary>
            IZQUIERDA = 0,
            DERECHA = 1,
            CENTRO = 2,
            JUSTIFICADO = 3
        }

        /// <summary>
        /// Tipo de texto insertado, simplemente normal o con salto de página y total de páginas
        /// </summary>
        public enum TipoTextoEnum
        {
            /// <summary>
            /// Only NUMERO_PAGINA_TOTAL_PAGINAS rewrites Texto in SellaPDF, and only Subrayado
            /// turns on underlining; the other members draw Texto as given.
            /// </summary>
            NORMAL,
            NUMERO_PAGINA,
            NUMERO_PAGINA_TOTAL_PAGINAS,
            Subrayado // underlined text
        }

        #endregion

        #region Clases

        /// <summary>
        /// Clase para liar el texto a escribir
        /// </summary>
        public class TextoEnPdf
        {
            /// <summary>
            /// Texto is overwritten in place for NUMERO_PAGINA_TOTAL_PAGINAS, so after stamping the
            /// caller's object holds the value built for the last page it was drawn on.
            /// </summary>
            public string Texto { get; set; }
            public FuenteEnum Fuente { get; set; }
            public Single TamañoFuente { get; set; }
            public System.Drawing.Color Color { get; set; }
            /// <summary>
            /// Used as the PDF fill opacity, where 1 is opaque and 0 invisible; unlike ImagenEnPdf
            /// it has no default, so an unset value is 0.
            /// </summary>
            public double Transparencia { get; set; }
            public EsquinaEnum EsquinaReferencia { get; set; }
            public Single AnguloRotacion { get; set; }
            public AlineamientoEnum Alineamiento { get; set; }
            /// <summary>
            /// Offsets in points from the chosen corner; for InferiorIzquierdaVisor both are read
            /// as the viewer's x and y, because each distance function also receives the other
            /// axis.
            /// </summary>
            public Single DistanciaDesdeX { get; set; }
            public Single DistanciaDesdeY { get; set; }
            /// <summary>
            /// Pages are 1-based and the range is inclusive; with both left at 0, or PaginaFin
            /// below PaginaInicio, the item is never drawn.
            /// </summary>
            public int PaginaInicio { get; set; }
            public int PaginaFin { get; set; }
            public TipoTextoEnum TipoTexto { get; set; }
        }

        /// <summary>
        /// Clase para montar la imagen
        /// </summary>
        public class QR
        {
            //Parámetros para crear la imagen qr
            public string url { get; set; }
            /// <summary>
            /// File path montarQr writes the PNG to before reading it back; the file is left at
            /// that path.
            /// </summary>
            public string urlGuardarImgQr { get; set; }
            public int anguloRotacion { get; set; }
            public System.Drawing.Color colorFondo { get; set; }
            public System.Drawing.Color colorFigura { get; set; }
            public EsquinaEnum esquinaReferencia { get; set; }
            public int ejeX { get; set; }
            public int ejeY { get; set; }
            /// <summary>
            /// Both the pixel size of the generated barcode image and the box the image is fitted
            /// into on the page.
            /// </summary>
            public int alturaImagen { get; set; }
            public int anchoImagen { get; set; }
            public int paginaInicio { get; set; }
            public int paginaFin { get; set; }
            public bool mostrarCodeText { get; set; }

        }

        /// <summary>
        /// Clase para liar la imagen a insertar
        /// </summary>
        public class ImagenEnPdf
        {
            /// <summary>
            /// Raw image bytes in any format the image factory accepts; montarQr fills this with
            /// PNG bytes.
            /// </summary>
            public byte[] Imagen { get; set; }
            public EsquinaEnum EsquinaReferencia { get; set; }
            public Single CoordenadaX { get; set; }
            public Single CoordenadaY { get; set; }
            /// <summary>
            /// Width and height in points of the box the image is scaled to fit into.
            /// </summary>
            public Single EscalaVertical { get; set; }
            public Single EscalaHorizontal { get; set; }
            /// <summary>
            /// Defaults to fully opaque; montarQr also sets 1 explicitly.
            /// </summary>
            public double Transparencia { get; set; } = 1;
            public Single AnguloRotacion { get; set; }
            public int PaginaInicio { get; set; }
            public int PaginaFin { get; set; }
        }

        #endregion

        /// <summary>
        /// Removes content from the bottom band of every page, keeping images, annotations and
        /// graphics; e.g. a crop box of 0,0,595,842 clears y from 0 to about 140.3.
        /// </summary>
        public static void borrarFirmas(String pdfOrigen, String pdfDestino)
        {
            PdfReader pdfReader = new PdfReader(pdfOrigen);
            PdfWriter pdfWriter = new PdfWriter(pdfDestino);

            
            // This document is used only for the page count; the pages themselves are edited by
            // the second processor loaded from the same source path.
            PdfDocument pdfDoc = new PdfDocument(pdfReader,pdfWriter);

            using (DevExpress.Pdf.PdfDocumentProcessor documentProcessor = new DevExpress.Pdf.PdfDocumentProcessor())
            {
                documentProcessor.LoadDocument(pdfOrigen);
                // Page indexes here are 0-based, unlike the 1-based loop in SellaPDF.
                for (int i=0;i<pdfDoc.GetNumberOfPages();i++)
                {
                    PdfPageFacade page = documentProcessor.DocumentFacade.Pages[i];
                    PdfRectangle pdfRectangle = ((PdfPageTreeObject)documentProcessor.Document.Pages[i]).CropBox;
                    // Top divided by six is used directly as the band's upper edge.
                    double sextoPaginaY = pdfRectangle.Top/6;
                    PdfRectangle rectangle = new PdfRectangle(pdfRectangle.Left, pdfRectangle.Bottom, pdfRectangle.Right, sextoPaginaY);
                    PdfClearContentOptions options = new PdfClearContentOptions();
                    options.ClearImages = false;
                    options.ClearAnnotations = false;
                    options.ClearGraphics = false;
                    page.ClearContent(rectangle, options);

                }
                
                
                // The first document is closed before SaveDocument writes to the same path, so the
                // processor's output is what remains at pdfDestino.
                pdfDoc.Close();
                documentProcessor.SaveDocument(pdfDestino);
                
            }
            
        }

        /// <summary>
        /// Does the actual stamping: texts are drawn before images on each page, so on overlap the
        /// images are painted over the texts.
        /// </summary>
        public static void SellaPDF(Stream PdfOrigen, Stream PdfDestino, List<TextoEnPdf> TextosAInsertar, List<ImagenEnPdf> ImagenesAInsertar, QR QrInsertar=null)
        {
            PdfReader pdfReader = new PdfReader(PdfOrigen); 
            PdfWriter pdfWriter = new PdfWriter(PdfDestino); 

            PdfDocument pdfDoc = new PdfDocument(pdfReader, pdfWriter);
            Document document = new Document(pdfDoc);
            // Taken once so every page-counter text shows the same total.
            int totalPaginas = pdfDoc.GetNumberOfPages();

            //Siempre que se inserta un qr lo añadimos a la lisa de imagenes
            if (QrInsertar != null)
            {
                // The caller's list gets the QR item appended, so ImagenesAInsertar must not be
                // null when a QR is given, and reusing the list stamps the QR again.
                ImagenesAInsertar.Add(montarQr(QrInsertar));
            }

            // Page numbers are 1-based here, matching PaginaInicio and PaginaFin.
            for (int i=1;i<=totalPaginas;i++)
            {
                if (TextosAInsertar != null)
                {
                    for(int j=0;j< TextosAInsertar.Count;j++)
                    {
                        // A fresh canvas, opacity state and font are set up for each text item on
                        // each page.
                        if (TextosAInsertar[j].PaginaInicio <= i && TextosAInsertar[j].PaginaFin >= i) { 
                             PdfPage page = pdfDoc.GetPage(i);

                            // Rotated size feeds the corner arithmetic, while the layout Canvas
                            // below is built on the unrotated size.
                            TSpdf.Kernel.Geom.Rectangle tamanoPagina = page.GetPageSizeWithRotation();

                            //Instanciamos un pdf canvas con la página del pdf a escribir
                            PdfCanvas pdfCanvas = new PdfCanvas(page);
                            pdfCanvas.BeginText();
                            PdfExtGState gState1 = new PdfExtGState();
                            // Opacity goes through an extended graphics state on the low-level
                            // canvas, so it applies to what the layout canvas then draws.
                            gState1.SetFillOpacity(((float)TextosAInsertar[j].Transparencia));
                            pdfCanvas.SetExtGState(gState1);

                            Canvas canvas = new Canvas(pdfCanvas, page.GetPageSize(), true);



                            // The font enum travels as its member name; an unknown name falls back
                            // to Times-Roman.
                            canvas.SetFont(devolverTipoFuente(TextosAInsertar[j].Fuente.ToString()));
                            canvas.SetFontSize(TextosAInsertar[j].TamañoFuente);
                            canvas.SetFontColor(new DeviceRgb(TextosAInsertar[j].Color.R, TextosAInsertar[j].Color.G, TextosAInsertar[j].Color.B));

                            // Underline is set on the canvas before the text is shown, so it
                            // applies to this item only.
                            if (TextosAInsertar[j].TipoTexto == TipoTextoEnum.Subrayado) canvas.SetUnderline();
                            switch (TextosAInsertar[j].TipoTexto)
                            {

                                case TipoTextoEnum.NUMERO_PAGINA_TOTAL_PAGINAS:
                                    {
                                        // Zero-padded to four digits on both sides, e.g. page 3 of
                                        // 12 gives "0003/0012".
                                        TextosAInsertar[j].Texto = i.ToString().PadLeft(4, '0') + "/" + totalPaginas.ToString().PadLeft(4, '0');
                                        break;
                                    }


                            }
                            // The angle is converted from degrees to radians by multiplying with
                            // about π/180, e.g. 90 gives about 1.5708; unlike images, text adds no
                            // page rotation for InferiorIzquierdaVisor.
                            canvas.ShowTextAligned(TextosAInsertar[j].Texto, calcularDistanciaX((int)TextosAInsertar[j].EsquinaReferencia,
                               tamanoPagina, TextosAInsertar[j].DistanciaDesdeX, page.GetRotation(), TextosAInsertar[j].DistanciaDesdeY), calcularDistanciaY((int)TextosAInsertar[j].EsquinaReferencia,
                               tamanoPagina, TextosAInsertar[j].DistanciaDesdeY, page.GetRotation(), TextosAInsertar[j].DistanciaDesdeX), devolverAlineamiento((int)TextosAInsertar[j].Alineamiento),
                               TextosAInsertar[j].AnguloRotacion * 0.017453f);

                            pdfCanvas.EndText();
                        } 


                    }
                }
                if (ImagenesAInsertar!=null)
                {
                    for (int j = 0; j < ImagenesAInsertar.Count; j++)
                    {
                        // Images follow the same per-page range test and canvas setup as texts.
                        if (ImagenesAInsertar[j].PaginaInicio <= i && ImagenesAInsertar[j].PaginaFin >= i) {
                             PdfPage page = pdfDoc.GetPage(i);
                            TSpdf.Kernel.Geom.Rectangle tamanoPagina = page.GetPageSizeWithRotation();

                            //Instanciamos un pdf canvas con la página del pdf a escribir
                            PdfCanvas pdfCanvas = new PdfCanvas(page);
                            pdfCanvas.BeginText();
                            PdfExtGState gState1 = new PdfExtGState();
                            // Fill opacity comes from Transparencia, which defaults to 1 for
                            // images.
                            gState1.SetFillOpacity(((float)ImagenesAInsertar[j].Transparencia));
                            pdfCanvas.SetExtGState(gState1);

                            Canvas canvas = new Canvas(pdfCanvas, page.GetPageSize(), true);

                            // The image bytes are parsed again for every page in the range.
                            ImageData imageData = ImageDataFactory.Create(ImagenesAInsertar[j].Imagen); 
                            Image imagenInsertar = new Image(imageData);
                             // For InferiorIzquierdaVisor the page's /Rotate degrees are added to
                             // the image angle, so with /Rotate 90 and AnguloRotacion 0 the image
                             // is turned 90 degrees on the page.
                             canvas.Add(imagenInsertar.ScaleToFit(ImagenesAInsertar[j].EscalaHorizontal, ImagenesAInsertar[j].EscalaVertical).SetFixedPosition(calcularDistanciaX((int)ImagenesAInsertar[j].EsquinaReferencia,
                                tamanoPagina, ImagenesAInsertar[j].CoordenadaX, page.GetRotation(), ImagenesAInsertar[j].CoordenadaY), calcularDistanciaY((int)ImagenesAInsertar[j].EsquinaReferencia, tamanoPagina,
                                ImagenesAInsertar[j].CoordenadaY, page.GetRotation(), ImagenesAInsertar[j].CoordenadaX)).SetRotationAngle(((ImagenesAInsertar[j].AnguloRotacion + (ImagenesAInsertar[j].EsquinaReferencia == EsquinaEnum.InferiorIzquierdaVisor ? page.GetRotation() : 0)) * 0.017453f)));
                            pdfCanvas.EndText();
                        }
                     
                    }
                    
                }
            }
            
            // Closing the document writes the stamped PDF to PdfDestino.
            pdfDoc.Close();
            document.Close();
        }

        /// <summary>
        /// File-path variant: the QR is added here and the delegate is called without it, so it is
        /// appended only once.
        /// </summary>
        public static void SellaPDF(String PdfOrigen, String PdfDestino, List<TextoEnPdf> TextosAInsertar, List<ImagenEnPdf> ImagenesAInsertar, QR QrInsertar=null)
        {
            //Siempre que se inserta un qr lo añadimos a la lisa de imagenes
            if (QrInsertar != null)
            {
                ImagenesAInsertar.Add(montarQr(QrInsertar));
            }
            // The source opens read-only with read sharing; the destination is created or
            // truncated and locked for writing.
            FileStream streamOrigen = new System.IO.FileStream(PdfOrigen, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read);
            FileStream streamSalida = new System.IO.FileStream(PdfDestino, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.None);
            // No using block wraps either FileStream, so their lifetime rests on the delegate's
            // close calls.
            SellaPDF(streamOrigen, streamSalida, TextosAInsertar, ImagenesAInsertar);
        }

        /// <summary>
        /// Returns the stamped PDF as a new stream, leaving the caller's input stream as the source
        /// only.
        /// </summary>
        public static Stream SellaPDF(Stream PdfOrigen, List<TextoEnPdf> TextosAInsertar, List<ImagenEnPdf> ImagenesAInsertar, QR QrInsertar=null)
        {

            //Siempre que se inserta un qr lo añadimos a la lisa de imagenes
            if (QrInsertar != null)
            {
                ImagenesAInsertar.Add(montarQr(QrInsertar));
            }

            MemoryStream streamSalida = new System.IO.MemoryStream();
            SellaPDF(PdfOrigen, streamSalida, TextosAInsertar, ImagenesAInsertar);
            // ToArray works even on a closed MemoryStream, and the new stream starts at position
            // 0, ready to read.
            return new MemoryStream(streamSalida.ToArray());
        }

        /// <summary>
        /// Loads the whole source file into memory, then stamps it the same way as the
        /// Stream-returning overload.
        /// </summary>
        public static Stream SellaPDF(String PdfOrigen, List<TextoEnPdf> TextosAInsertar, List<ImagenEnPdf> ImagenesAInsertar, QR QrInsertar=null)
        {

            //Siempre que se inserta un qr lo añadimos a la lisa de imagenes
            if (QrInsertar != null)
            {
                ImagenesAInsertar.Add(montarQr(QrInsertar));
            }

            MemoryStream streamSalida = new System.IO.MemoryStream();
            // The source file is read fully, so it is not kept open while stamping.
            MemoryStream streamOrigen = new MemoryStream(System.IO.File.ReadAllBytes(PdfOrigen)); 
            SellaPDF(streamOrigen, streamSalida, TextosAInsertar, ImagenesAInsertar);

            return new MemoryStream(streamSalida.ToArray());
        }

        #region funciones Privadas

        /// <summary>
        /// Calcula la distancia de un punto en x
        /// </summary>
        /// <param name="esquina"></param>
        /// <param name="tamañoPagina"></param>
        /// <param name="coordenada"></param>
        /// <returns></returns>
        private static float calcularDistanciaX(int esquina, Rectangle tamañoPagina, float coordenada, int rotacion = 0, float otra = 0)
        {
            // Left corners use the offset as is and right corners subtract it from the width, e.g.
            // width 595 with offset 50 gives 545; an unknown corner returns 0.
            float distanciaDesdeX = 0;
            switch (esquina)
            {
                case (int)EsquinaEnum.INFERIOR_IZQUIERDA:
                    distanciaDesdeX = coordenada;
                    break;
                case (int)EsquinaEnum.INFERIOR_DERECHA:
                    distanciaDesdeX = tamañoPagina.GetWidth() - coordenada;
                    break;
                case (int)EsquinaEnum.SUPERIOR_IZQUIERDA:
                    distanciaDesdeX = coordenada;
                    break;
                case (int)EsquinaEnum.SUPERIOR_DERECHA:
                    distanciaDesdeX = tamañoPagina.GetWidth() - coordenada;
                    break;
                case (int)EsquinaEnum.InferiorIzquierdaVisor: // coordenada, otra: viewer's x, y; tamañoPagina as shown
                    // Maps viewer coordinates onto the unrotated page; e.g. a 595×842 page with
                    // /Rotate 90 has a shown size of 842×595, so viewer (100, 50) gives x = 595 −
                    // 50 = 545.
                    distanciaDesdeX = rotacion == 90 ? tamañoPagina.GetHeight() - otra : rotacion == 180 ? tamañoPagina.GetWidth() - coordenada : rotacion == 270 ? otra : coordenada;
                    break;
            }

            return distanciaDesdeX;

        }

        /// <summary>
        /// Monta una imagen tipo QR desde cero
        /// </summary>
        /// <param name="QrInsertar">Objeto con los parámetros necesarios para montar la imagen</param>
        /// <returns>Reotrna un objeto tipo ImagenEnPdf que se insertará en el documento</returns>
        private static ImagenEnPdf montarQr(QR QrInsertar)
        {
            // Renders the QR to a PNG file, reads it back and wraps it as an ImagenEnPdf with
            // opacity 1.
            ImagenEnPdf qrPdf = new ImagenEnPdf();
            DevExpress.BarCodes.BarCode barcode = new BarCode();
            barcode.Symbology = Symbology.QRCode;
            barcode.CodeText = QrInsertar.url;
            barcode.BackColor = QrInsertar.colorFondo;
            barcode.ForeColor = QrInsertar.colorFigura;
            barcode.RotationAngle = 0;
            // The text is encoded with the system default encoding, and the byte compaction mode
            // below encodes these bytes.
            barcode.CodeBinaryData = System.Text.Encoding.Default.GetBytes(barcode.CodeText);

            // Error level H is the highest QR error-correction level.
            barcode.Options.QRCode.CompactionMode = QRCodeCompactionMode.Byte;
            barcode.Options.QRCode.ErrorLevel = QRCodeErrorLevel.H;
            barcode.Options.QRCode.ShowCodeText = QrInsertar.mostrarCodeText;

            // Image size and fit box share the same values, so the QR is placed at roughly its
            // pixel size in points.
            barcode.ImageHeight = QrInsertar.alturaImagen;
            barcode.ImageWidth = QrInsertar.anchoImagen;
            barcode.Module = 2;
            // Writing to urlGuardarImgQr needs a writable path; any existing file there is what
            // gets read back if the write fails silently.
            barcode.Save(QrInsertar.urlGuardarImgQr, DevExpress.Drawing.DXImageFormat.Png);
            qrPdf.Imagen = System.IO.File.ReadAllBytes(QrInsertar.urlGuardarImgQr);
            qrPdf.EsquinaReferencia = QrInsertar.esquinaReferencia;
            // Width and height here set the fit box in SellaPDF, not a scale factor.
            qrPdf.EscalaHorizontal = QrInsertar.anchoImagen;
            qrPdf.EscalaVertical = QrInsertar.alturaImagen;
            qrPdf.Transparencia = 1;
            qrPdf.CoordenadaX = QrInsertar.ejeX;
            qrPdf.CoordenadaY = QrInsertar.ejeY;
            qrPdf.AnguloRotacion = QrInsertar.anguloRotacion;
            qrPdf.PaginaInicio = QrInsertar.paginaInicio;
            qrPdf.PaginaFin = QrInsertar.paginaFin;

            return qrPdf;
        }

        /// <summary>
        /// Calcula la distancia de un punto en y
        /// </summary>
        /// <param name="esquina"></param>
        /// <param name="tamañoPagina"></param>
        /// <param name="coordenada"></param>
        /// <returns></returns>
        private static float calcularDistanciaY(int esquina, Rectangle tamañoPagina, float coordenada, int rotacion = 0, float otra = 0)
        {
            float distanciaDesdeY = 0;

            switch (esquina)
            {
                case (int)EsquinaEnum.INFERIOR_IZQUIERDA:
                    distanciaDesdeY = coordenada;
                    break;
                case (int)EsquinaEnum.INFERIOR_DERECHA:
                    distanciaDesdeY = coordenada;
                    break;
                case (int)EsquinaEnum.SUPERIOR_IZQUIERDA:
                    // Top corners subtract the offset from the height, e.g. height 842 with offset
                    // 30 gives 812; bottom corners use it as is.
                    distanciaDesdeY = tamañoPagina.GetHeight() - coordenada;
                    break;
                case (int)EsquinaEnum.SUPERIOR_DERECHA:
                    distanciaDesdeY = tamañoPagina.GetHeight() - coordenada;
                    break;
                case (int)EsquinaEnum.InferiorIzquierdaVisor: // coordenada, otra: viewer's y, x
                    // Continues the same example: viewer (100, 50) with /Rotate 90 gives y = 100;
                    // with /Rotate 270, y = 842 − 100 = 742.
                    distanciaDesdeY = rotacion == 90 ? otra : rotacion == 180 ? tamañoPagina.GetHeight() - coordenada : rotacion == 270 ? tamañoPagina.GetWidth() - otra : coordenada;
                    break;
            }

            return distanciaDesdeY;

        }

        /// <summary>
        /// Devuelve diferentes datos de la fecha
        /// </summary>
        /// <param name="fecha"> Formato de carácter [dd/MM/yyyy]</param>
        /// <param name="datoADevolver">DIA,MES,AÑO</param>
        /// <returns></returns>
        public static string devolverDatosFecha(DateTime fecha, string datoADevolver)
        {

            // Unknown keys return an empty string; the key is upper-cased first, so "dia" and
            // "Dia" also match.
            String datoSeleccionado = "";
            switch (datoADevolver.ToUpper())
            {

                case "DIA":
                    // The invariant format gives a two-digit day, e.g. day 5 gives "05".
                    datoSeleccionado = fecha.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture).Split('/')[0];
                    break;
                case "MES":
                    // The month name follows the current culture, not the invariant one, and is
                    // then upper-cased.
                    datoSeleccionado = fecha.ToString("MMMM").ToUpper();
                    break;
                case "AÑO":
                    datoSeleccionado = fecha.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture).Split('/')[2];
                    break;
            }

            return datoSeleccionado;

        }

        /// <summary>
        /// Devuelve diferentes datos de la cadena introducida
        /// </summary>
        /// <param name="cadenaDatos"> Formato de carácter [datos]</param>
        /// <param name="seleccionarDato">Posición (1, 2 o 3) de la palabra a devolver</param>
        /// <returns></returns>
        public static string devolverDatos(string cadenaDatos, int seleccionarDato)
        {

            // Any position other than 1, 2 or 3 returns an empty string.
            String datoSeleccionado = "";

            switch (seleccionarDato)
            {

                case 1:
                    // Splits on single spaces, e.g. "uno dos tres" with 2 gives "dos"; fewer words
                    // than the position asked for throws IndexOutOfRangeException.
                    datoSeleccionado = cadenaDatos.Split(' ')[0];
                    break;
                case 2:
                    datoSeleccionado = cadenaDatos.Split(' ')[1];
                    break;
                case 3:
                    datoSeleccionado = cadenaDatos.Split(' ')[2];
                    break;
            }

            return datoSeleccionado;

        }

        /// <summary>
        /// Devuelve el alineamiento del texto
        /// </summary>
        /// <param name="alineamiento"></param>
        /// <returns></returns>
        private static TextAlignment devolverAlineamiento(int alineamiento)
        {
            // Starts at LEFT so an unmatched value still returns a valid alignment.
            TextAlignment _alineamiento = TextAlignment.LEFT;
            switch (alineamiento)
            {
                case (int)AlineamientoEnum.IZQUIERDA:
                    _alineamiento = TextAlignment.LEFT;
                    break;
                case (int)AlineamientoEnum.DERECHA:
                    _alineamiento = TextAlignment.RIGHT;
                    break;
                case (int)AlineamientoEnum.CENTRO:
                    _alineamiento = TextAlignment.CENTER;
                    break;
                case (int)AlineamientoEnum.JUSTIFICADO:
                    _alineamiento = TextAlignment.JUSTIFIED;
                    break;
            }

            return _alineamiento;
        }

        /// <summary>
        /// Devuelve el tipo de fuente donde escribrirá
        /// </summary>
        /// <param name="nombreFuente"></param>
        /// <returns></returns>
        private static TSpdf.Kernel.Font.PdfFont devolverTipoFuente(string nombreFuente)
        {

            // Each call creates a new font object, once per text item and page in SellaPDF.
            PdfFont _fuente;

            // Maps each FuenteEnum name to one of the 14 standard PDF font names.
            switch (nombreFuente)
            {
                case "COURIER":
                    _fuente = PdfFontFactory.CreateFont("Courier");
                    break;
                case "COURIER_BOLD":
                    _fuente = PdfFontFactory.CreateFont("Courier-Bold");
                    break;
                case "COURIER_BOLDOBLIQUE":
                    _fuente = PdfFontFactory.CreateFont("Courier-BoldOblique");
                    break;
                case "COURIER_OBLIQUE":
                    _fuente = PdfFontFactory.CreateFont("Courier-Oblique");
                    break;
                case "HELVETICA":
                    _fuente = PdfFontFactory.CreateFont("Helvetica");
                    break;
                case "HELVETICA_BOLD":
                    _fuente = PdfFontFactory.CreateFont("Helvetica-Bold");
                    break;
                case "HELVETICA_BOLDOBLIQUE":
                    _fuente = PdfFontFactory.CreateFont("Helvetica-BoldOblique");
                    break;
                case "HELVETICA_OBLIQUE":
                    _fuente = PdfFontFactory.CreateFont("Helvetica-Oblique");
                    break;
                case "SYMBOL":
                    _fuente = PdfFontFactory.CreateFont("Symbol");
                    break;
                case "TIMES_ROMAN":
                    _fuente = PdfFontFactory.CreateFont("Times-Roman");
                    break;
                case "TIMES_BOLD":
                    _fuente = PdfFontFactory.CreateFont("Times-Bold");
                    break;
                case "TIMES_BOLDITALIC":
                    _fuente = PdfFontFactory.CreateFont("Times-BoldItalic");
                    break;
                case "TIMES_ITALIC":
                    _fuente = PdfFontFactory.CreateFont("Times-Italic");
                    break;
                case "ZAPFDINGBATS":
                    _fuente = PdfFontFactory.CreateFont("ZapfDingbats");
                    break;
                // Reached by any name not listed, including the number string an undefined enum
                // value turns into.
                default:
                    _fuente = PdfFontFactory.CreateFont("Times-Roman");
                    break;
            }

            return _fuente;
        }

        #endregion

    }
}
