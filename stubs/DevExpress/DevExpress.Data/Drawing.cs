// Stand-in for DevExpress.Drawing and DevExpress.Drawing.Printing (v23.2): the font, margin,
// paper and image-format types that the report designer files and tsPDFUtilsCore_de's Sellado.cs name.
namespace DevExpress.Drawing
{
    public enum DXFontStyle { Regular = 0, Bold = 1, Italic = 2, Underline = 4, Strikeout = 8 }
    public enum DXGraphicsUnit { World = 0, Display = 1, Pixel = 2, Point = 3, Inch = 4, Document = 5, Millimeter = 6 }
    public enum DXImageFormat { Png, Jpeg, Bmp }

    public class DXFontAdditionalProperty
    {
        public DXFontAdditionalProperty() { }
        public DXFontAdditionalProperty(string name, object value) { Name = name; Value = value; }
        public string Name { get; set; }
        public object Value { get; set; }
    }

    public class DXFont
    {
        public DXFont(string familyName, float size, DXFontStyle style = DXFontStyle.Regular, DXGraphicsUnit unit = DXGraphicsUnit.Point, params DXFontAdditionalProperty[] additionalProperties)
        { Name = familyName; Size = size; Style = style; Unit = unit; }
        public string Name { get; }
        public float Size { get; }
        public DXFontStyle Style { get; }
        public DXGraphicsUnit Unit { get; }
        public bool Bold => (Style & DXFontStyle.Bold) != 0;
        public bool Italic => (Style & DXFontStyle.Italic) != 0;
    }

    public class DXMargins
    {
        public DXMargins() { }
        public DXMargins(float left, float right, float top, float bottom) { Left = left; Right = right; Top = top; Bottom = bottom; }
        public float Left { get; set; }
        public float Right { get; set; }
        public float Top { get; set; }
        public float Bottom { get; set; }
    }
}

namespace DevExpress.Drawing.Printing
{
    /// <summary>
    /// Only Custom, Letter and A4 exist in this stub, while DevExpress's DXPaperKind lists many
    /// more paper sizes.
    /// </summary>
    public enum DXPaperKind { Custom = 0, Letter = 1, A4 = 9 }
}
