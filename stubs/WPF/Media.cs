// Stand-in for WPF's brushes, colours, transforms and geometry collections (PresentationCore:
// System.Windows.Media) as the project's cavity cross-section control uses them. Not Microsoft's
// code: plain values that are held, not drawn. Matrix and Point are Mono's own (WindowsBase).
using System.Collections.ObjectModel;

namespace System.Windows.Media
{
    public struct Color
    {
        public byte A { get; set; }
        public byte R { get; set; }
        public byte G { get; set; }
        public byte B { get; set; }
        // The floating-point channels, as fractions of the byte values (no gamma: nothing is drawn).
        public float ScA { get => A / 255f; set => A = Channel(value); }
        public float ScR { get => R / 255f; set => R = Channel(value); }
        public float ScG { get => G / 255f; set => G = Channel(value); }
        public float ScB { get => B / 255f; set => B = Channel(value); }
        private static byte Channel(float value) => (byte)Math.Round(Math.Max(0, Math.Min(1, value)) * 255);
        public static Color FromRgb(byte r, byte g, byte b) => new Color { A = 255, R = r, G = g, B = b };
    }

    public abstract class Brush { }

    public sealed class SolidColorBrush : Brush
    {
        public SolidColorBrush(Color color) { Color = color; }
        public Color Color { get; set; }
    }

    public static class Brushes
    {
        public static SolidColorBrush Black { get; } = new SolidColorBrush(Color.FromRgb(0, 0, 0));
        public static SolidColorBrush Blue { get; } = new SolidColorBrush(Color.FromRgb(0, 0, 255));
        public static SolidColorBrush Gray { get; } = new SolidColorBrush(Color.FromRgb(128, 128, 128));
        public static SolidColorBrush LightGray { get; } = new SolidColorBrush(Color.FromRgb(211, 211, 211));
        public static SolidColorBrush Red { get; } = new SolidColorBrush(Color.FromRgb(255, 0, 0));
    }

    public abstract class Transform { }

    public sealed class TranslateTransform : Transform
    {
        public TranslateTransform(double offsetX, double offsetY) { X = offsetX; Y = offsetY; }
        public double X { get; set; }
        public double Y { get; set; }
    }

    public sealed class RotateTransform : Transform
    {
        public RotateTransform(double angle, double centerX, double centerY) { Angle = angle; CenterX = centerX; CenterY = centerY; }
        public double Angle { get; set; }
        public double CenterX { get; set; }
        public double CenterY { get; set; }
    }

    public sealed class PointCollection : Collection<Point> { }

    public sealed class DoubleCollection : Collection<double> { }
}
