// Stand-in for WPF's element base (PresentationCore: System.Windows.UIElement, Visibility, routed
// events) as the project's search bar uses it. Not Microsoft's code: it renders nothing and takes
// no mouse or keyboard input; a click comes by RaiseEvent, as UI automation sends it.
using System;

namespace System.Windows
{
    public enum Visibility { Visible, Hidden, Collapsed }

    public sealed class RoutedEvent { }

    public class RoutedEventArgs : EventArgs
    {
        public RoutedEventArgs(RoutedEvent routedEvent) { RoutedEvent = routedEvent; }
        public RoutedEvent RoutedEvent { get; }
    }

    public delegate void RoutedEventHandler(object sender, RoutedEventArgs e);

    public class UIElement
    {
        public Visibility Visibility { get; set; }

        /// <summary>There is no keyboard input to direct, so taking the focus always succeeds.</summary>
        public bool Focus() => true;

        /// <summary>Delivers the event to this element's handlers of it.</summary>
        public virtual void RaiseEvent(RoutedEventArgs e) { }
    }
}
