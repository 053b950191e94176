// Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Windows): palette sets as a plain WinForms
// window with one tab per palette, and drop targets. Not Autodesk's code.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Windows
{
    [Flags]
    public enum DockSides { None = 0, Left = 0x1000, Right = 0x2000, Top = 0x4000, Bottom = 0x8000 }

    [Flags]
    public enum PaletteSetStyles
    {
        ShowPropertiesMenu = 0x2, ShowAutoHideButton = 0x4, ShowCloseButton = 0x8, NameEditable = 0x10,
        ShowTabForSingle = 0x40, UsePaletteNameAsTitleForSingle = 0x80, Snappable = 0x20,
    }

    public class Palette
    {
        public string Name { get; }
        internal Palette(string name) { Name = name; }
    }

    public partial class PaletteSet : IDisposable
    {
        private readonly Form window = new Form { ShowInTaskbar = false, FormBorderStyle = FormBorderStyle.SizableToolWindow };
        private readonly TabControl tabs = new TabControl { Dock = System.Windows.Forms.DockStyle.Fill };

        public PaletteSet(string name) : this(name, Guid.Empty) { }
        public PaletteSet(string name, Guid toolID) : this(name, null, toolID) { }
        /// <summary>
        /// The command name and tool ID are ignored, so no size or position is kept between
        /// sessions, unlike AutoCAD, which stores a palette set's state under its tool ID.
        /// </summary>
        public PaletteSet(string name, string cmd, Guid toolID)
        {
            window.Text = name;
            window.Controls.Add(tabs);
            window.FormClosing += (s, e) => { if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; Visible = false; } };
        }

        public string Name { get => window.Text; set => window.Text = value; }
        public int Count => tabs.TabPages.Count;
        public Icon Icon { get => window.Icon; set => window.Icon = value; }
        public Size Size { get => window.Size; set => window.Size = value; }
        /// <summary>
        /// Only stored: the window never docks, unlike AutoCAD.
        /// </summary>
        public DockSides Dock { get; set; }
        public PaletteSetStyles Style { get; set; }
        public bool IsDisposed => window.IsDisposed;

        public bool Visible
        {
            get => window.Visible;
            set { if (value) window.Show(); else window.Hide(); }
        }

        public Palette Add(string name, Control control)
        {
            var page = new TabPage(name);
            control.Dock = System.Windows.Forms.DockStyle.Fill;
            page.Controls.Add(control);
            tabs.TabPages.Add(page);
            return new Palette(name);
        }

        public void Dispose() => window.Dispose();
    }

    /// <summary>Receives what is dropped on the drawing window.</summary>
    public abstract class DropTarget
    {
        public virtual void OnDrop(DragEventArgs e) { }
        public virtual void OnDragEnter(DragEventArgs e) { }
        public virtual void OnDragLeave() { }
        public virtual void OnDragOver(DragEventArgs e) { }
    }
}
