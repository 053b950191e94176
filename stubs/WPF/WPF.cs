// Stand-in for WPF's element base (PresentationCore: System.Windows.UIElement, Visibility, routed
// events; PresentationFramework: FrameworkElement) as the project's search bar and cavity
// cross-section control use it. Not Microsoft's code: it renders nothing and takes no mouse or
// keyboard input; a click comes by RaiseEvent, as UI automation sends it, and keyboard focus moves
// by Focus() and Keyboard.
using System;
using System.Collections.ObjectModel;
using System.Windows.Input;
using System.Windows.Media;

namespace System.Windows
{
    public enum Visibility { Visible, Hidden, Collapsed }

    public enum VerticalAlignment { Top, Center, Bottom, Stretch }

    public enum TextAlignment { Left, Right, Center, Justify }

    public sealed class RoutedEvent { }

    public class RoutedEventArgs : EventArgs
    {
        public RoutedEventArgs() { }
        public RoutedEventArgs(RoutedEvent routedEvent) { RoutedEvent = routedEvent; }
        public RoutedEvent RoutedEvent { get; }
        /// <summary>Set by a handler that has dealt with the event.</summary>
        public bool Handled { get; set; }
    }

    public delegate void RoutedEventHandler(object sender, RoutedEventArgs e);

    public struct Thickness
    {
        public Thickness(double uniformLength) : this(uniformLength, uniformLength, uniformLength, uniformLength) { }
        public Thickness(double left, double top, double right, double bottom) { Left = left; Top = top; Right = right; Bottom = bottom; }
        public double Left { get; set; }
        public double Top { get; set; }
        public double Right { get; set; }
        public double Bottom { get; set; }
    }

    public class UIElement
    {
        public Visibility Visibility { get; set; }
        public bool IsEnabled { get; set; } = true;
        public bool SnapsToDevicePixels { get; set; }
        public Transform RenderTransform { get; set; }
        // Canvas.Left/Top of this element (NaN: not set).
        internal double canvasLeft = double.NaN, canvasTop = double.NaN;

        public event KeyboardFocusChangedEventHandler GotKeyboardFocus;
        public event KeyboardFocusChangedEventHandler LostKeyboardFocus;
        /// <summary>Never raised: there is no mouse.</summary>
        public event MouseButtonEventHandler PreviewMouseLeftButtonUp { add { } remove { } }

        public bool IsKeyboardFocused => Keyboard.FocusedElement == this;

        /// <summary>Takes the keyboard focus, as an enabled element does; the element that had it
        /// gets LostKeyboardFocus, this one GotKeyboardFocus.</summary>
        public bool Focus()
        {
            if (!IsEnabled) return false;
            Keyboard.Focus(this);
            return true;
        }

        internal void OnKeyboardFocusChanged(KeyboardFocusChangedEventArgs e, bool got) =>
            (got ? GotKeyboardFocus : LostKeyboardFocus)?.Invoke(this, e);

        /// <summary>Delivers the event to this element's handlers of it.</summary>
        public virtual void RaiseEvent(RoutedEventArgs e) { }
    }

    public class FrameworkElement : UIElement
    {
        public string Name { get; set; } = "";
        public object Tag { get; set; }
        public double Width { get; set; } = double.NaN;
        public double Height { get; set; } = double.NaN;
        public Thickness Margin { get; set; }
        public VerticalAlignment VerticalAlignment { get; set; } = VerticalAlignment.Stretch;
    }
}

// Stand-in for the WPF controls (PresentationFramework: System.Windows.Controls) that the project's
// search bar and cavity cross-section control are made of. Not Microsoft's code: plain objects that
// hold their content and raise their events; nothing is laid out or drawn.
namespace System.Windows.Controls
{
    public enum Orientation { Horizontal, Vertical }

    public class Control : FrameworkElement
    {
        public Brush Foreground { get; set; }
        public Thickness BorderThickness { get; set; } = new Thickness(1);
        public Thickness Padding { get; set; }
        public VerticalAlignment VerticalContentAlignment { get; set; } = VerticalAlignment.Top;
    }

    public class ContentControl : Control
    {
        public object Content { get; set; }
    }

    public class UserControl : ContentControl { }

    public class TextBlock : FrameworkElement
    {
        public string Text { get; set; } = "";
    }

    public class TextBox : Control
    {
        private string text = "";

        /// <summary>Raised after the text has changed.</summary>
        public event EventHandler TextChanged;

        public TextAlignment TextAlignment { get; set; }

        public string Text
        {
            get => text;
            set
            {
                value = value ?? "";
                if (value == text) return;
                text = value;
                TextChanged?.Invoke(this, EventArgs.Empty);
            }
        }
    }

    public abstract class ButtonBase : ContentControl
    {
        public static readonly RoutedEvent ClickEvent = new RoutedEvent();

        public event RoutedEventHandler Click;

        public override void RaiseEvent(RoutedEventArgs e)
        {
            if (e.RoutedEvent == ClickEvent) Click?.Invoke(this, e);
        }
    }

    public class Button : ButtonBase { }

    public class CheckBox : ButtonBase
    {
        private bool? isChecked = false;

        /// <summary>Raised when IsChecked becomes true.</summary>
        public event RoutedEventHandler Checked;
        /// <summary>Raised when IsChecked becomes false.</summary>
        public event RoutedEventHandler Unchecked;

        public bool? IsChecked
        {
            get => isChecked;
            set
            {
                if (value == isChecked) return;
                isChecked = value;
                if (value == true) Checked?.Invoke(this, new RoutedEventArgs());
                else if (value == false) Unchecked?.Invoke(this, new RoutedEventArgs());
            }
        }
    }

    public class UIElementCollection : Collection<UIElement> { }

    public abstract class Panel : FrameworkElement
    {
        public UIElementCollection Children { get; } = new UIElementCollection();
    }

    /// <summary>Places its children at their Left and Top (nothing is drawn here).</summary>
    public class Canvas : Panel
    {
        public static double GetLeft(UIElement element) => element.canvasLeft;
        public static void SetLeft(UIElement element, double length) => element.canvasLeft = length;
        public static double GetTop(UIElement element) => element.canvasTop;
        public static void SetTop(UIElement element, double length) => element.canvasTop = length;
    }

    /// <summary>Lays its children over one another in one cell (nothing is drawn here).</summary>
    public class Grid : Panel { }

    /// <summary>Lays its children one after another (nothing is drawn here).</summary>
    public class StackPanel : Panel
    {
        public Orientation Orientation { get; set; } = Orientation.Vertical;
    }
}

// Stand-in for WPF's keyboard focus (PresentationCore: System.Windows.Input) as the project's cavity
// cross-section control uses it. Not Microsoft's code: one keyboard, whose focus moves only by
// UIElement.Focus() and Keyboard.Focus/ClearFocus (a host types into a text box that way).
namespace System.Windows.Input
{
    public class KeyboardFocusChangedEventArgs : RoutedEventArgs
    {
        public KeyboardFocusChangedEventArgs(UIElement oldFocus, UIElement newFocus) { OldFocus = oldFocus; NewFocus = newFocus; }
        public UIElement OldFocus { get; }
        public UIElement NewFocus { get; }
    }

    public delegate void KeyboardFocusChangedEventHandler(object sender, KeyboardFocusChangedEventArgs e);

    public class MouseButtonEventArgs : RoutedEventArgs { }

    public delegate void MouseButtonEventHandler(object sender, MouseButtonEventArgs e);

    public static class Keyboard
    {
        public static UIElement FocusedElement { get; private set; }

        /// <summary>Moves the focus to element (null: to nothing): the element that had it gets
        /// LostKeyboardFocus, then element GotKeyboardFocus.</summary>
        public static UIElement Focus(UIElement element)
        {
            var old = FocusedElement;
            if (old == element) return element;
            FocusedElement = element;
            var e = new KeyboardFocusChangedEventArgs(old, element);
            old?.OnKeyboardFocusChanged(e, false);
            element?.OnKeyboardFocusChanged(new KeyboardFocusChangedEventArgs(old, element), true);
            return element;
        }

        public static void ClearFocus() => Focus(null);
    }
}

// Stand-in for WPF's brushes, colours, transforms and geometry collections (PresentationCore:
// System.Windows.Media) as the project's cavity cross-section control uses them. Not Microsoft's
// code: plain values that are held, not drawn. Matrix and Point are Mono's own (WindowsBase).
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

// Stand-in for WPF's shapes (PresentationFramework: System.Windows.Shapes) as the project's cavity
// cross-section control uses them. Not Microsoft's code: they hold their geometry and brushes and
// draw nothing.
namespace System.Windows.Shapes
{
    public abstract class Shape : FrameworkElement
    {
        public Brush Stroke { get; set; }
        public Brush Fill { get; set; }
        public double StrokeThickness { get; set; } = 1;
        public DoubleCollection StrokeDashArray { get; set; } = new DoubleCollection();
    }

    public sealed class Line : Shape
    {
        public double X1 { get; set; }
        public double Y1 { get; set; }
        public double X2 { get; set; }
        public double Y2 { get; set; }
    }

    public sealed class Polygon : Shape
    {
        public PointCollection Points { get; set; } = new PointCollection();
    }

    public sealed class Polyline : Shape
    {
        public PointCollection Points { get; set; } = new PointCollection();
    }

    public sealed class Ellipse : Shape { }
}

// Stand-in for WindowsFormsIntegration's ElementHost (System.Windows.Forms.Integration), the WinForms
// control that shows a WPF element. Not Microsoft's code: a plain WinForms control holding the
// element, which is not drawn.
namespace System.Windows.Forms.Integration
{
    public class ElementHost : Control
    {
        public UIElement Child { get; set; }
    }
}
