// Stand-in for WPF's element base (PresentationCore: System.Windows.UIElement, Visibility, routed
// events) as the project's search bar uses it. Not Microsoft's code: it renders nothing and takes
// no mouse or keyboard input; a click comes by RaiseEvent, as UI automation sends it.
using System;

namespace System.Windows
{
    public enum Visibility { Visible, Hidden, Collapsed }

    public sealed class RoutedEvent
    {
        public RoutedEvent(string name) { Name = name; }
        public string Name { get; }
    }

    public class RoutedEventArgs : EventArgs
    {
        public RoutedEventArgs(RoutedEvent routedEvent) { RoutedEvent = routedEvent; }
        public RoutedEvent RoutedEvent { get; }
    }

    public delegate void RoutedEventHandler(object sender, RoutedEventArgs e);

    public class UIElement
    {
        private static UIElement focused;

        public Visibility Visibility { get; set; }

        public bool IsFocused => focused == this;

        /// <summary>Makes this the one element with the keyboard focus.</summary>
        public bool Focus()
        {
            focused = this;
            return true;
        }

        /// <summary>Delivers the event to this element's handlers of it.</summary>
        public virtual void RaiseEvent(RoutedEventArgs e) { }
    }
}
