// Stand-in for DevExpress.Utils (DevExpress.Data v23.2): DefaultBoolean and PointFloat, as the
// program and the report designer files use them.
namespace DevExpress.Utils
{
    public enum DefaultBoolean { True = 0, False = 1, Default = 2 }

    public struct PointFloat
    {
        public PointFloat(float x, float y) { X = x; Y = y; }
        public float X { get; set; }
        public float Y { get; set; }
    }
}
