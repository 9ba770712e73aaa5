// Stand-in for TSpdfUtils, the maker's PDF helper library, as GestionParlamento calls it:
// pdf.UnePdfs (merge PDFs given as bytes, into a stream or a file) and Firmas.FirmaPDF (sign a PDF
// file with a PKCS#12 certificate given as a stream and its password). Done with PDFsharp 6.2.4
// (page import; signing through PdfSharp.Cryptography, which uses System.Security.Cryptography.Pkcs).
using System.IO;
using System.Security.Cryptography.X509Certificates;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;
using PdfSharp.Pdf.Signatures;

namespace TSpdfUtils
{
    public static class pdf
    {
        // The callers always pass True, True, Nothing, True after the documents; what the maker's
        // parameters meant is not visible from them, so this stand-in accepts and ignores them.

        /// <summary>The pages of every document, in order, as one PDF.</summary>
        public static MemoryStream UnePdfs(byte[][] documentos, bool opcion1, bool opcion2, object opcion3, bool opcion4)
        {
            var merged = new PdfDocument();
            foreach (var bytes in documentos)
                using (var source = PdfReader.Open(new MemoryStream(bytes), PdfDocumentOpenMode.Import))
                    foreach (PdfPage page in source.Pages) merged.AddPage(page);
            var ms = new MemoryStream();
            merged.Save(ms, false);
            ms.Position = 0;
            return ms;
        }

        /// <summary>As the other overload, written to the file ficheroDestino.</summary>
        public static void UnePdfs(byte[][] documentos, string ficheroDestino, bool opcion1, bool opcion2, object opcion3, bool opcion4)
        {
            File.WriteAllBytes(ficheroDestino, UnePdfs(documentos, opcion1, opcion2, opcion3, opcion4).ToArray());
        }
    }

    public static class Firmas
    {
        /// <summary>
        /// Signs pdfOrigen into pdfDestino with the certificate (PKCS#12 bytes in certificado,
        /// opened with clave); razon, contacto and lugar go into the signature. With visible the
        /// signature also gets a box on the first page. alias and the last two arguments are accepted
        /// for the callers' signature and not used.
        /// </summary>
        public static void FirmaPDF(Stream certificado, string clave, string alias, string pdfOrigen, string pdfDestino,
            string razon, string contacto, string lugar, bool visible, bool opcion, string otro)
        {
            var ms = new MemoryStream();
            certificado.CopyTo(ms);
            var cert = new X509Certificate2(ms.ToArray(), clave, X509KeyStorageFlags.Exportable);
            using (var doc = PdfReader.Open(new MemoryStream(File.ReadAllBytes(pdfOrigen)), PdfDocumentOpenMode.Modify))
            {
                var options = new DigitalSignatureOptions
                {
                    Reason = razon, ContactInfo = contacto, Location = lugar, PageIndex = 0,
                    Rectangle = visible ? new XRect(36, 36, 200, 50) : new XRect(0, 0, 0, 0)
                };
                DigitalSignatureHandler.ForDocument(doc, new PdfSharpDefaultSigner(cert, PdfMessageDigestType.SHA256, null), options);
                doc.Save(pdfDestino);
            }
        }
    }
}
