// Stand-in for AutoCAD .NET API members that 036 JalmeLia (Library Explorer, symbol authoring) and
// 045 ZalbeVan (library editor) use. Not Autodesk's code.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public class DocumentBeginCloseEventArgs : EventArgs
    {
        public bool Vetoed { get; private set; }
        public void Veto() => Vetoed = true;
    }

    public delegate void DocumentBeginCloseEventHandler(object sender, DocumentBeginCloseEventArgs e);

    public partial class Document
    {
        private DocumentBeginCloseEventHandler beginClose;
        private bool beginCloseHooked;

        /// <summary>Raised as the host starts closing this document (before DocumentToBeDestroyed's other handlers run on it).</summary>
        public event DocumentBeginCloseEventHandler BeginDocumentClose
        {
            add
            {
                beginClose += value;
                if (beginCloseHooked) return;
                beginCloseHooked = true;
                Application.DocumentManager.DocumentToBeDestroyed += (s, e) => { if (e.Document == this) beginClose?.Invoke(this, new DocumentBeginCloseEventArgs()); };
            }
            remove { beginClose -= value; }
        }
    }
}

namespace Autodesk.AutoCAD.ApplicationServices
{
    public partial class Document
    {
        /// <summary>A document on a new drawing that no collection holds.</summary>
        public static Document Create(string templateFileName) => new Document(new Database(true, false), "Drawing.dwg");

        /// <summary>The stand-in renders nothing: the preview is a white image of the asked size.</summary>
        public System.Drawing.Bitmap CapturePreviewImage(uint width, uint height) => DocumentExtension.CapturePreviewImage(this, width, height);
    }

    public static partial class DocumentExtension
    {
        public static Interop.AcadDocument GetAcadDocument(this Document doc) => new Interop.AcadDocument(doc);
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class DBObjectCollection : System.Collections.ObjectModel.Collection<DBObject> { }
}

namespace Autodesk.AutoCAD.EditorInput
{
    public class SelectionRemovedEventArgs : EventArgs
    {
        public SelectionSet RemovedObjects { get; internal set; }
        public SelectionSet Selection { get; internal set; }
    }

    public delegate void SelectionRemovedEventHandler(object sender, SelectionRemovedEventArgs e);

    public partial class Editor
    {
        /// <summary>Raised when a selection prompt drops objects; the stand-in's prompts drop none.</summary>
        public event SelectionRemovedEventHandler SelectionRemoved { add { } remove { } }
    }
}

namespace Autodesk.AutoCAD.Interop
{
    public partial class AcadApplication
    {
        /// <summary>The stand-in has no views to zoom.</summary>
        public void ZoomExtents() { }
    }
}

namespace Autodesk.Windows
{
    public class RibbonToolTip
    {
        public string Title { get; set; }
        public string Content { get; set; }
        public bool IsHelpEnabled { get; set; } = true;
    }

    public class RibbonItem
    {
        public string Id { get; set; }
        public string Name { get; set; }
        public string Text { get; set; }
        public object ToolTip { get; set; }
        public object Tag { get; set; }
        public bool IsEnabled { get; set; } = true;
        public bool IsVisible { get; set; } = true;
    }

    public class RibbonButton : RibbonItem { }

    public class RibbonItemCollection : System.Collections.ObjectModel.Collection<RibbonItem> { }

    public class RibbonCombo : RibbonItem
    {
        public RibbonItemCollection Items { get; } = new RibbonItemCollection();
        public object Current { get; set; }
    }

    public class RibbonPanelSource
    {
        public RibbonItemCollection Items { get; } = new RibbonItemCollection();
    }

    public class RibbonPanel
    {
        public string Id { get; set; }
        public bool IsVisible { get; set; } = true;
        public RibbonPanelSource Source { get; set; } = new RibbonPanelSource();
        public RibbonItem FindItem(string id) => Source.Items.FirstOrDefault(i => i.Id == id);
    }

    public partial class RibbonTab
    {
        public System.Collections.ObjectModel.Collection<RibbonPanel> Panels { get; } = new System.Collections.ObjectModel.Collection<RibbonPanel>();
        public RibbonPanel FindPanel(string id) => Panels.FirstOrDefault(p => p.Id == id);
    }

    public partial class RibbonControl
    {
        public RibbonTab FindTab(string id) => Tabs.FirstOrDefault(t => t.Id == id);
    }
}

namespace Autodesk.AutoCAD.ApplicationServices
{
    public partial class Document
    {
        public DocumentLock LockDocument(DocumentLockMode lockMode) => LockDocument();
    }

    public static partial class DocumentCollectionExtension
    {
        public static Document Add(DocumentCollection documents, string templateFileName) => documents.Add(templateFileName);
    }
}

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static partial class Application
    {
        /// <summary>The host's idle is its WinForms message loop going idle.</summary>
        public static event EventHandler Idle
        {
            add { System.Windows.Forms.Application.Idle += value; }
            remove { System.Windows.Forms.Application.Idle -= value; }
        }
    }
}

namespace Autodesk.AutoCAD.Geometry
{
    public partial struct Point2d
    {
        public static Vector2d operator -(Point2d a, Point2d b) => b.GetVectorTo(a);
        public static Point2d operator +(Point2d p, Vector2d v) => new Point2d(p.X + v.X, p.Y + v.Y);
    }

    public partial struct Vector2d
    {
        public static Vector2d operator /(Vector2d v, double d) => new Vector2d(v.X / d, v.Y / d);
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>A paper-space viewport: the stand-in keeps it only as an entity kind.</summary>
    public class Viewport : Entity
    {
        internal override Extents3d? ExtentsIn(Geometry.Matrix3d m) => null;
    }

    /// <summary>The stand-in's drawings are neither signed nor encrypted.</summary>
    public class SecurityParameters { }

    public partial class Database
    {
        /// <summary>The drawing's linetype scale (LTSCALE).</summary>
        public double Ltscale { get; set; } = 1.0;
        public SecurityParameters SecurityParameters => null;
        public void SaveAs(string fileName, bool bBakAndRename, DwgVersion version, SecurityParameters security) => SaveAs(fileName, version);
    }

    public partial class LinetypeTableRecord
    {
        /// <summary>The dash lengths of the pattern line ("A,12.7,-6.35,..."): positive a dash, negative a gap, 0 a dot.</summary>
        public double DashLengthAt(int index)
        {
            var parts = PatternText.Split(',').Skip(1).Select(t => t.Trim()).Where(t => t.Length > 0 && !t.StartsWith("[")).ToList();
            if (index < 0 || index >= parts.Count) throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "No dash " + index + ".");
            return double.Parse(parts[index], System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}

namespace Autodesk.AutoCAD.Internal
{
    public static partial class AcAeUtilities
    {
        /// <summary>The block the block editor edits: the stand-in has no block editor, so there is none.</summary>
        public static string GetBlockName() => throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "Not in the block editor.");
    }
}

namespace Autodesk.AutoCAD.EditorInput
{
    public partial class SelectionAddedEventArgs
    {
        private readonly List<int> removed = new List<int>();
        /// <summary>The objects the prompt adds to the selection.</summary>
        public SelectionSet AddedObjects => Selection;
        /// <summary>Keeps the added object at the index out of the selection.</summary>
        public void Remove(int index) => removed.Add(index);
        internal ObjectId[] Kept => Selection.GetObjectIds().Where((id, i) => !removed.Contains(i)).ToArray();
    }

    public delegate void SelectionAddedEventHandler(object sender, SelectionAddedEventArgs e);

    public partial class Editor
    {
        /// <summary>Raised as a selection prompt adds objects; handlers may keep some out.</summary>
        public event SelectionAddedEventHandler SelectionAdded;

        /// <summary>The objects that stay selected after the SelectionAdded handlers ran.</summary>
        internal ObjectId[] FilterAdded(ObjectId[] ids)
        {
            if (SelectionAdded == null || ids.Length == 0) return ids;
            var e = new SelectionAddedEventArgs(SelectionSet.FromObjectIds(ids), SelectionFlags.Normal);
            SelectionAdded(this, e);
            return e.Kept;
        }
    }
}

namespace Autodesk.AutoCAD.Windows
{
    public delegate void PaletteSetSizeEventHandler(object sender, PaletteSetSizeEventArgs e);

    public partial class PaletteSet
    {
        /// <summary>Docked to a side of the host window.</summary>
        public bool Anchored => Dock != DockSides.None;

        /// <summary>Raised as the palette window is resized.</summary>
        public event PaletteSetSizeEventHandler SizeChanged
        {
            add { window.SizeChanged += Forward(value); }
            remove { window.SizeChanged -= Forward(value); }
        }

        private readonly System.Collections.Generic.Dictionary<PaletteSetSizeEventHandler, EventHandler> sizeHandlers = new System.Collections.Generic.Dictionary<PaletteSetSizeEventHandler, EventHandler>();
        private EventHandler Forward(PaletteSetSizeEventHandler handler)
        {
            if (!sizeHandlers.TryGetValue(handler, out var forward))
                sizeHandlers[handler] = forward = (s, e) => handler(this, new PaletteSetSizeEventArgs(window.Width, window.Height));
            return forward;
        }
    }
}
