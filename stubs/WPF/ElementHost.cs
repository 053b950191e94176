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
