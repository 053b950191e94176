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
