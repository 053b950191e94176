// Stand-in for AutoCAD .NET API members that the manage palettes (009 ZalroRia, 011 DrareRix,
// 013 ValneVik) use: palette-set state and size notifications, the selection-added arguments.
// Not Autodesk's code.
using System;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Windows
{
    /// <summary>
    /// Imitates AutoCAD's palette-set, window, selection, viewport-table, extents and COM
    /// automation members with no screen behind them: window and document sizes are fixed or
    /// caller-set values, images are blank white, and regeneration does nothing.
    /// </summary>
    public enum StateEventIndex { Show = 0, Hide = 1, ThemeChange = 2 }

    public class PaletteSetStateEventArgs : EventArgs
    {
        public StateEventIndex NewState { get; }
        public PaletteSetStateEventArgs(StateEventIndex newState) { NewState = newState; }
    }

    public delegate void PaletteSetStateEventHandler(object sender, PaletteSetStateEventArgs e);

    public class PaletteSetSizeEventArgs : EventArgs
    {
        public double Width { get; }
        public double Height { get; }
        public PaletteSetSizeEventArgs(double width, double height) { Width = width; Height = height; }
    }

    public partial class PaletteSet
    {
        private PaletteSetStateEventHandler stateChanged;
        private bool stateHooked;

        /// <summary>The stand-in's palette window is never rolled up.</summary>
        public bool RolledUp => false;

        /// <summary>Raised as the palette window is shown or hidden.</summary>
        public event PaletteSetStateEventHandler StateChanged
        {
            add
            {
                stateChanged += value;
                if (stateHooked) return;
                stateHooked = true;
                // Only Show and Hide are raised here, both taken from the window's visibility;
                // AutoCAD also raises other states, such as ThemeChange.
                window.VisibleChanged += (s, e) => stateChanged?.Invoke(this, new PaletteSetStateEventArgs(window.Visible ? StateEventIndex.Show : StateEventIndex.Hide));
            }
            remove { stateChanged -= value; }
        }
    }
}

namespace Autodesk.AutoCAD.EditorInput
{
    [Flags]
    public enum SelectionFlags { Normal = 0, PickPoints = 1, Duplicates = 2, SubSelection = 4, Undo = 8, PickfirstSet = 16 }

    public partial class SelectionAddedEventArgs : EventArgs
    {
        public SelectionSet Selection { get; }
        public SelectionFlags Flags { get; }
        public SelectionAddedEventArgs(SelectionSet selection, SelectionFlags flags) { Selection = selection; Flags = flags; }
    }
}

namespace Autodesk.AutoCAD.Windows
{
    public partial class Window
    {
        public enum State { Normal = 1, Minimized = 2, Maximized = 3 }
        /// <summary>
        /// Fixed starting values that only a caller's set changes, whereas in AutoCAD they report
        /// the real application window.
        /// </summary>
        public State WindowState { get; set; } = State.Maximized;
        public System.Windows.Size DeviceIndependentSize { get; set; } = new System.Windows.Size(800, 600);
    }
}

namespace Autodesk.AutoCAD.Windows.Data
{
    /// <summary>A selection handed to a contextual tab's rule: the entities' type names.</summary>
    public class Selection
    {
        private readonly System.Collections.Generic.List<string> types;
        public Selection(System.Collections.Generic.IEnumerable<string> typeNames) { types = new System.Collections.Generic.List<string>(typeNames); }
        public int Count => types.Count;
        public bool ContainsOnly(string typeName) => types.TrueForAll(t => string.Equals(t, typeName, StringComparison.OrdinalIgnoreCase));
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using Autodesk.AutoCAD.Geometry;

    /// <summary>Walks a symbol table's record ids.</summary>
    public sealed class SymbolTableEnumerator : IEnumerator, IDisposable
    {
        private readonly List<ObjectId> ids;
        private int index = -1;
        internal SymbolTableEnumerator(List<ObjectId> ids) { this.ids = ids; }
        public ObjectId Current => ids[index];
        object IEnumerator.Current => Current;
        public bool MoveNext() => ++index < ids.Count;
        public void Reset() => index = -1;
        public void Dispose() { }
    }

    public class ViewportTable : SymbolTable { }

    public partial class ViewportTableRecord
    {
        public Point2d CenterPoint { get; set; }
        public double Height { get; set; } = 300;
        public double Width { get; set; } = 400;
        public Point3d Target { get; set; }
        public Vector3d ViewDirection { get; set; } = Vector3d.ZAxis;
        public double ViewTwist { get; set; }
    }

    public partial class Database
    {
        private ObjectId viewportTableId;

        /// <summary>The viewport table, made with its "*Active" record when first asked for.</summary>
        public ObjectId ViewportTableId
        {
            get
            {
                if (viewportTableId.IsNull)
                {
                    viewportTableId = AddObject(new ViewportTable(), ObjectId.Null);
                    Get<SymbolTable>(viewportTableId).Add(new ViewportTableRecord { Name = "*Active" });
                }
                return viewportTableId;
            }
        }

        public Point2d Limmin { get; set; } = new Point2d(0, 0);
        public Point2d Limmax { get; set; } = new Point2d(420, 297);
        public Point3d Extmin { get; set; } = new Point3d(1e20, 1e20, 1e20);
        public Point3d Extmax { get; set; } = new Point3d(-1e20, -1e20, -1e20);

        /// <summary>Extents of model space's entities.</summary>
        public void UpdateExt(bool bBestFit)
        {
            Extents3d? all = null;
            foreach (var id in ModelSpaceRecord.EntityIds.Where(i => i.IsValid && !i.IsErased))
                if (Get<DBObject>(id) is Entity e) all = Entity.Join(all, e.Bounds);
            if (all == null) return;
            Extmin = all.Value.MinPoint;
            Extmax = all.Value.MaxPoint;
        }

        /// <summary>Copies the entities into the output database's model space, with the base
        /// point as its INSBASE.</summary>
        public void Wblock(Database outputDataBase, ObjectIdCollection outObjIds, Point3d basePoint, DuplicateRecordCloning cloning)
        {
            outputDataBase.WblockCloneObjects(outObjIds, outputDataBase.ModelSpaceRecord.ObjectId, new IdMapping(), cloning, false);
            outputDataBase.Insbase = basePoint;
        }
    }
}

namespace Autodesk.AutoCAD.EditorInput
{
    public partial class Editor
    {
        /// <summary>The stand-in keeps no separate view state, so the viewports are always in step.</summary>
        public void UpdateTiledViewportsInDatabase() { }
        public void UpdateTiledViewportsFromDatabase() { }
    }
}

namespace Autodesk.AutoCAD.ApplicationServices
{
    /// <summary>The stand-in renders nothing: a preview is a white image of the asked size.</summary>
    public static partial class DocumentExtension
    {
        public static void CloseAndDiscard(Document doc) => doc.CloseAndDiscard();
        public static void CloseAndSave(Document doc, string fileName) => doc.CloseAndSave(fileName);

        public static System.Drawing.Bitmap CapturePreviewImage(Document doc, uint width, uint height)
        {
            var bmp = new System.Drawing.Bitmap((int)Math.Max(1, width), (int)Math.Max(1, height));
            using (var g = System.Drawing.Graphics.FromImage(bmp)) g.Clear(System.Drawing.Color.White);
            return bmp;
        }
    }

    public static partial class DocumentCollectionExtension
    {
        public static Document Open(DocumentCollection documents, string fileName) => documents.Open(fileName, false);
        public static Document Open(DocumentCollection documents, string fileName, bool forReadOnly) => documents.Open(fileName, forReadOnly);
    }

    public static partial class Application
    {
        /// <summary>The COM automation object of the host.</summary>
        public static object AcadApplication { get; } = new Interop.AcadApplication();
    }
}

namespace Autodesk.AutoCAD.Interop.Common
{
    public enum AcRegenType { acActiveViewport = 0, acAllViewports = 1 }

    public class AcadEntity
    {
        internal DatabaseServices.ObjectId Id;
        public string ObjectName => Id.ObjectClass?.Name;
    }
}

namespace Autodesk.AutoCAD.Interop
{
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using Autodesk.AutoCAD.DatabaseServices;
    using Autodesk.AutoCAD.Interop.Common;

    /// <summary>The host's automation object; its documents are the stand-in's.</summary>
    public partial class AcadApplication
    {
        public AcadDocument ActiveDocument => new AcadDocument(ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument);
    }

    public partial class AcadDocument
    {
        private readonly ApplicationServices.Document doc;
        internal AcadDocument(ApplicationServices.Document doc) { this.doc = doc; }
        /// <summary>
        /// Start at zero and change only when set, whereas AutoCAD reports the document window's
        /// actual size.
        /// </summary>
        public int Height { get; set; }
        public int Width { get; set; }
        /// <summary>
        /// Empty here, whereas AutoCAD regenerates the drawing.
        /// </summary>
        public void Regen(AcRegenType whichViewports) { }
        /// <summary>Runs the typed text through the host's command line.</summary>
        public void SendCommand(string command) => doc.SendStringToExecute(command, true, false, false);
        public AcadSelectionSets SelectionSets { get; } = new AcadSelectionSets();
        public AcadModelSpace ModelSpace => new AcadModelSpace(doc.Database);

        /// <summary>The stand-in renders nothing: an exported bitmap is white, at the window's size.</summary>
        public void Export(string fileName, string extension, AcadSelectionSet selectionSet)
        {
            // The file always holds BMP data, whatever the extension; AutoCAD picks the export
            // format from the extension.
            using (var bmp = ApplicationServices.DocumentExtension.CapturePreviewImage(doc, (uint)Math.Max(1, Width), (uint)Math.Max(1, Height)))
            using (var file = System.IO.File.Create(fileName + "." + extension.ToLowerInvariant()))
                bmp.Save(file, System.Drawing.Imaging.ImageFormat.Bmp);
        }
    }

    public class AcadSelectionSets : IEnumerable
    {
        private readonly List<AcadSelectionSet> sets = new List<AcadSelectionSet>();
        /// <summary>
        /// Adds a set even when that name is already taken, whereas AutoCAD's Add fails on a
        /// duplicate name.
        /// </summary>
        public AcadSelectionSet Add(string name)
        {
            var set = new AcadSelectionSet(name, sets);
            sets.Add(set);
            return set;
        }
        public IEnumerator GetEnumerator() => sets.ToList().GetEnumerator();
    }

    public class AcadSelectionSet
    {
        private readonly List<AcadSelectionSet> owner;
        private readonly List<AcadEntity> items = new List<AcadEntity>();
        internal AcadSelectionSet(string name, List<AcadSelectionSet> owner) { Name = name; this.owner = owner; }
        public string Name { get; }
        public int Count => items.Count;
        public void AddItems(object items) { foreach (AcadEntity e in (IEnumerable)items) this.items.Add(e); }
        public void Delete() => owner.Remove(this);
    }

    public class AcadModelSpace
    {
        private readonly List<ObjectId> ids;
        internal AcadModelSpace(Database db) { ids = db.ModelSpaceRecord.EntityIds.Where(i => i.IsValid && !i.IsErased).ToList(); }
        public int Count => ids.Count;
        public AcadEntity Item(object index) => new AcadEntity { Id = ids[Convert.ToInt32(index)] };
    }
}

namespace Autodesk.AutoCAD.Geometry
{
    /// <summary>A curve in space that can tell whether a point lies on it (within 1e-6).</summary>
    public abstract class Curve3d
    {
        public abstract bool IsOn(Point3d point);
    }

    public partial class LineSegment3d
    {
        /// <summary>
        /// Uses a fixed absolute tolerance of 1e-6, whereas AutoCAD's IsOn uses the global
        /// tolerance.
        /// </summary>
        public override bool IsOn(Point3d point) => Math.Abs(StartPoint.DistanceTo(point) + point.DistanceTo(EndPoint) - Length) < 1e-6;
    }

    /// <summary>An arc segment of a polyline: on it are the points at its radius from its centre that
    /// lie on the bulge's side of the chord.</summary>
    public class CircularArc3d : Curve3d
    {
        public Point3d Center { get; }
        public double Radius { get; }
        public Point3d StartPoint { get; }
        public Point3d EndPoint { get; }
        private readonly double bulge;
        internal CircularArc3d(Point3d start, Point3d end, Point3d center, double radius, double bulge)
        { StartPoint = start; EndPoint = end; Center = center; Radius = radius; this.bulge = bulge; }
        public override bool IsOn(Point3d point)
        {
            if (Math.Abs(point.DistanceTo(Center) - Radius) > 1e-6) return false;
            double side = (EndPoint.X - StartPoint.X) * (point.Y - StartPoint.Y) - (EndPoint.Y - StartPoint.Y) * (point.X - StartPoint.X);
            return side * bulge <= 1e-9;
        }
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    using Autodesk.AutoCAD.Geometry;

    public partial class Polyline
    {
        public CircularArc3d GetArcSegmentAt(int index)
        {
            var arc = GetArcSegment2dAt(index);
            return new CircularArc3d(GetPoint3dAt(index), GetPoint3dAt((index + 1) % NumberOfVertices), new Point3d(arc.Center.X, arc.Center.Y, Elevation), arc.Radius, GetBulgeAt(index));
        }
    }
}
