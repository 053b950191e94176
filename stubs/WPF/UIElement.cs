// Stand-in for WPF's element base (PresentationCore: System.Windows.UIElement, Visibility, routed
// events; PresentationFramework: FrameworkElement) as the project's search bar and cavity
// cross-section control use it. Not Microsoft's code: it renders nothing and takes no mouse or
// keyboard input; a click comes by RaiseEvent, as UI automation sends it, and keyboard focus moves
// by Focus() and Keyboard.
using System;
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
