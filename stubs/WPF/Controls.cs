// Stand-in for the WPF controls (PresentationFramework: System.Windows.Controls) that the project's
// search bar is made of. Not Microsoft's code: plain objects that hold their content and raise their
// events; nothing is laid out or drawn.
using System;
using System.Collections.ObjectModel;

namespace System.Windows.Controls
{
    public enum Orientation { Horizontal, Vertical }

    public class Control : UIElement { }

    public class ContentControl : Control
    {
        public object Content { get; set; }
    }

    public class UserControl : ContentControl { }

    public class TextBlock : UIElement
    {
        public string Text { get; set; } = "";
    }

    public class TextBox : Control
    {
        private string text = "";

        /// <summary>Raised after the text has changed.</summary>
        public event EventHandler TextChanged;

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

    public class UIElementCollection : Collection<UIElement> { }

    public abstract class Panel : UIElement
    {
        public UIElementCollection Children { get; } = new UIElementCollection();
    }

    /// <summary>Lays its children over one another in one cell (nothing is drawn here).</summary>
    public class Grid : Panel { }

    /// <summary>Lays its children one after another (nothing is drawn here).</summary>
    public class StackPanel : Panel
    {
        public Orientation Orientation { get; set; } = Orientation.Vertical;
    }
}
