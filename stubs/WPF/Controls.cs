// Stand-in for the WPF controls (PresentationFramework: System.Windows.Controls) that the project's
// search bar and cavity cross-section control are made of. Not Microsoft's code: plain objects that
// hold their content and raise their events; nothing is laid out or drawn.
using System;
using System.Collections.ObjectModel;
using System.Windows.Media;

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
