// Stand-in for DevExpress.BarCodes (v23.2) as tsPDFUtilsCore_de's Sellado.montarQr calls it: a QR code saved as a
// PNG of ImageWidth x ImageHeight pixels. The code is made by QRCoder 1.8.1 and drawn with
// System.Drawing.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using DevExpress.Drawing;
using QRCoder;

namespace DevExpress.BarCodes
{
    public enum Symbology { QRCode }
    public enum QRCodeCompactionMode { AlphaNumeric, Byte, Numeric }
    public enum QRCodeErrorLevel { L, M, Q, H }

    public class QRCodeOptions
    {
        public QRCodeCompactionMode CompactionMode { get; set; } = QRCodeCompactionMode.Byte;
        public QRCodeErrorLevel ErrorLevel { get; set; } = QRCodeErrorLevel.M;
        public bool ShowCodeText { get; set; } = true;
    }

    public class BarCodeOptions
    {
        public QRCodeOptions QRCode { get; } = new QRCodeOptions();
    }

    public class BarCode
    {
        public Symbology Symbology { get; set; }
        public string CodeText { get; set; }
        /// <summary>When set (Byte compaction), these bytes are encoded instead of CodeText.</summary>
        public byte[] CodeBinaryData { get; set; }
        public Color BackColor { get; set; } = Color.White;
        public Color ForeColor { get; set; } = Color.Black;
        public float RotationAngle { get; set; }
        public int ImageWidth { get; set; } = 100;
        public int ImageHeight { get; set; } = 100;
        /// <summary>Module size in pixels; reduced when the code would not fit in the image.</summary>
        public double Module { get; set; } = 2;
        public BarCodeOptions Options { get; } = new BarCodeOptions();

        public void Save(string fileName, DXImageFormat format)
        {
            using (var bmp = Draw())
                bmp.Save(fileName, format == DXImageFormat.Jpeg ? ImageFormat.Jpeg : format == DXImageFormat.Bmp ? ImageFormat.Bmp : ImageFormat.Png);
        }

        Bitmap Draw()
        {
            var ecc = (QRCodeGenerator.ECCLevel)Enum.Parse(typeof(QRCodeGenerator.ECCLevel), Options.QRCode.ErrorLevel.ToString());
            QRCodeData data;
            // CompactionMode only decides whether CodeBinaryData or CodeText is encoded. Text is
            // handed to QRCoder, which picks its own encoding mode, so AlphaNumeric and Numeric
            // change nothing here, whereas DevExpress encodes in the mode that is set.
            using (var gen = new QRCodeGenerator())
                data = CodeBinaryData != null && Options.QRCode.CompactionMode == QRCodeCompactionMode.Byte
                    ? gen.CreateQrCode(CodeBinaryData, ecc)
                    : gen.CreateQrCode(CodeText ?? "", ecc);
            var matrix = data.ModuleMatrix;       // includes the quiet zone
            int n = matrix.Count;
            bool text = Options.QRCode.ShowCodeText && !string.IsNullOrEmpty(CodeText);
            int textHeight = text ? Math.Max(8, ImageHeight / 8) : 0;
            float module = (float)Math.Min(Module, Math.Min(ImageWidth, ImageHeight - textHeight) / (double)n);
            float left = (ImageWidth - module * n) / 2, top = (ImageHeight - textHeight - module * n) / 2;

            var bmp = new Bitmap(ImageWidth, ImageHeight);
            using (var g = Graphics.FromImage(bmp))
            using (var fore = new SolidBrush(ForeColor))
            {
                g.Clear(BackColor);
                if (RotationAngle != 0)
                {
                    g.TranslateTransform(ImageWidth / 2f, ImageHeight / 2f);
                    g.RotateTransform(RotationAngle);
                    g.TranslateTransform(-ImageWidth / 2f, -ImageHeight / 2f);
                }
                for (int r = 0; r < n; r++)
                    for (int c = 0; c < n; c++)
                        if (matrix[r][c]) g.FillRectangle(fore, left + c * module, top + r * module, module, module);
                if (text)
                    using (var f = new Font(FontFamily.GenericSansSerif, textHeight * 0.7f, GraphicsUnit.Pixel))
                        g.DrawString(CodeText, f, fore, new RectangleF(0, ImageHeight - textHeight, ImageWidth, textHeight),
                            new StringFormat { Alignment = StringAlignment.Center });
            }
            return bmp;
        }

    }
}
