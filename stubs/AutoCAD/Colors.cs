// Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Colors): colours by index, by layer or by
// true colour. Not Autodesk's code.
namespace Autodesk.AutoCAD.Colors
{
    /// <summary>
    /// Lacks the ByPen, LayerOff and LayerFrozen members that AutoCAD's enumeration defines at
    /// 0xC4, 0xC6 and 0xC7.
    /// </summary>
    public enum ColorMethod
    {
        ByLayer = 0xC0,
        ByBlock = 0xC1,
        ByColor = 0xC2,
        ByAci = 0xC3,
        Foreground = 0xC5,
        None = 0xC8,
    }

    public sealed partial class Color
    {
        public ColorMethod ColorMethod { get; }
        public short ColorIndex { get; }
        private readonly int rgb;
        private Color(ColorMethod method, short index, int rgb) { ColorMethod = method; ColorIndex = index; this.rgb = rgb; }

        public static Color FromColorIndex(ColorMethod method, short index) =>
            new Color(method, method == ColorMethod.ByLayer ? (short)256 : method == ColorMethod.ByBlock ? (short)0 : index, 0);
        public static Color FromRgb(byte red, byte green, byte blue) => new Color(ColorMethod.ByColor, -1, (red << 16) | (green << 8) | blue);
        public static Color FromColor(System.Drawing.Color value) => FromRgb(value.R, value.G, value.B);

        public byte Red => (byte)(rgb >> 16);
        public byte Green => (byte)(rgb >> 8);
        public byte Blue => (byte)rgb;
        public bool IsByLayer => ColorMethod == ColorMethod.ByLayer;
        public bool IsByBlock => ColorMethod == ColorMethod.ByBlock;

        public override string ToString() => ColorMethod + ":" + ColorIndex + ":" + rgb;
        internal static Color Parse(string s)
        {
            var parts = s.Split(':');
            return new Color((ColorMethod)System.Enum.Parse(typeof(ColorMethod), parts[0]), short.Parse(parts[1]), parts.Length > 2 ? int.Parse(parts[2]) : 0);
        }
    }
}
