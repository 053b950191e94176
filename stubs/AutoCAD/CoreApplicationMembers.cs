// Stand-in for AutoCAD .NET API members the core cycle (030 with 002, 035, 063, connections, objects
// manager) and TalvaBex use: the main and document windows, the status bar, long transactions
// (the stand-in has no in-place reference edit, so none is ever current), and the internal
// utilities. Not Autodesk's code.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Windows
{
    /// <summary>A window of the host; the stand-in draws none, so each has only a handle of its own.</summary>
    public partial class Window : System.Windows.Forms.IWin32Window
    {
        private static long next = 0x1000;
        /// <summary>
        /// The handle is a counter value starting at 0x1001, not a real Win32 window handle like
        /// AutoCAD's, so native window calls cannot use it.
        /// </summary>
        public IntPtr Handle { get; } = new IntPtr(System.Threading.Interlocked.Increment(ref next));
        public bool Visible { get; set; } = true;
        /// <summary>
        /// Does nothing here, whereas AutoCAD gives the window keyboard focus.
        /// </summary>
        public void Focus() { }
    }

    public enum PaneStyles { Normal = 1, NoBorders = 2, PopUp = 4, Command = 8, Stretch = 16, PopOut = 32 }

    public class Pane
    {
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public string Text { get; set; } = "";
        public string ToolTipText { get; set; } = "";
        public PaneStyles Style { get; set; } = PaneStyles.Normal;
    }

    public class PaneCollection : IEnumerable
    {
        private readonly List<Pane> panes = new List<Pane>();
        public int Count => panes.Count;
        public Pane this[int index] => panes[index];
        public void Add(Pane pane) => panes.Add(pane);
        public void Insert(int index, Pane pane) => panes.Insert(index, pane);
        public void Remove(Pane pane) => panes.Remove(pane);
        public void RemoveAt(int index) => panes.RemoveAt(index);
        public IEnumerator GetEnumerator() => panes.ToList().GetEnumerator();
    }

    /// <summary>The status bar's panes; the visible panes' texts are what a user would read.</summary>
    public class StatusBar
    {
        public PaneCollection Panes { get; } = new PaneCollection();
        /// <summary>
        /// Does nothing here; AutoCAD redraws the status bar to show changed panes.
        /// </summary>
        public void Update() { }
    }
}

namespace Autodesk.AutoCAD.ApplicationServices
{
    public partial class Document
    {
        public Windows.Window Window { get; } = new Windows.Window();
        public bool IsActive => Application.DocumentManager.MdiActiveDocument == this;
    }

    public static partial class Application
    {
        public static Windows.Window MainWindow => Core.Application.MainWindow;
        public static Windows.StatusBar StatusBar => Core.Application.StatusBar;
        public static DatabaseServices.LongTransactionManager LongTransactionManager => Core.Application.LongTransactionManager;
        /// <summary>
        /// The owner handle is ignored, so the form is shown with no owner, unlike AutoCAD, which
        /// parents the dialog to it.
        /// </summary>
        public static System.Windows.Forms.DialogResult ShowModalDialog(IntPtr owner, System.Windows.Forms.Form formToShow) => formToShow.ShowDialog();
        /// <summary>
        /// Both the owner and persistSizeAndPosition are ignored here, so no size or position is
        /// kept between showings as AutoCAD does.
        /// </summary>
        public static System.Windows.Forms.DialogResult ShowModalDialog(IntPtr owner, System.Windows.Forms.Form formToShow, bool persistSizeAndPosition) => formToShow.ShowDialog();
        /// <summary>
        /// The owner handle is ignored and the form is shown unowned, unlike AutoCAD.
        /// </summary>
        public static void ShowModelessDialog(IntPtr owner, System.Windows.Forms.Form formToShow) => formToShow.Show();
    }
}

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static partial class Application
    {
        public static Windows.Window MainWindow { get; } = new Windows.Window();
        public static Windows.StatusBar StatusBar { get; } = new Windows.StatusBar();
        public static DatabaseServices.LongTransactionManager LongTransactionManager { get; } = new DatabaseServices.LongTransactionManager();
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>An in-place edit of a block; the stand-in starts none.</summary>
    public class LongTransaction : DBObject
    {
        public ObjectId OriginBlock { get; internal set; }
    }

    public class LongTransactionManager
    {
        internal LongTransactionManager() { }
        public ObjectId CurrentLongTransactionFor(ApplicationServices.Document doc) => ObjectId.Null;
    }
}

namespace Autodesk.AutoCAD.Internal
{
    public static partial class Utils
    {
        /// <summary>
        /// An empty body in this stub; AutoCAD turns floating windows on or off.
        /// </summary>
        public static void EnableFloatingWindows(bool enable) { }
        /// <summary>
        /// Does nothing here, whereas AutoCAD moves keyboard focus to the drawing view.
        /// </summary>
        public static void SetFocusToDwgView() { }
        /// <summary>The host shows the command prompt again after each command.</summary>
        public static void PostCommandPrompt() { }
    }

    public static partial class AcAeUtilities
    {
        /// <summary>True while the active drawing has a block open in the block editor (BLOCKEDITOR).</summary>
        public static bool IsInBlockEditor => Convert.ToInt32(ApplicationServices.Core.Application.GetSystemVariable("BLOCKEDITOR")) != 0;
    }
}

namespace Autodesk.AutoCAD.Geometry
{
    /// <summary>An ordered list of points (what IntersectWith and the selection polygons take).</summary>
    public class Point3dCollection : IEnumerable
    {
        private readonly List<Point3d> items = new List<Point3d>();
        public Point3dCollection() { }
        public Point3dCollection(Point3d[] points) { items.AddRange(points); }
        public int Count => items.Count;
        public Point3d this[int index] { get => items[index]; set => items[index] = value; }
        public int Add(Point3d value) { items.Add(value); return items.Count - 1; }
        public void Insert(int index, Point3d value) => items.Insert(index, value);
        public bool Contains(Point3d value) => items.Contains(value);
        public int IndexOf(Point3d value) => items.IndexOf(value);
        public void Remove(Point3d value) => items.Remove(value);
        public void RemoveAt(int index) => items.RemoveAt(index);
        public void Clear() => items.Clear();
        public void CopyTo(Point3d[] array, int index) => items.CopyTo(array, index);
        public IEnumerator GetEnumerator() => items.ToList().GetEnumerator();
    }

    public class Point2dCollection : IEnumerable
    {
        private readonly List<Point2d> items = new List<Point2d>();
        public int Count => items.Count;
        public Point2d this[int index] { get => items[index]; set => items[index] = value; }
        public int Add(Point2d value) { items.Add(value); return items.Count - 1; }
        public void Clear() => items.Clear();
        public IEnumerator GetEnumerator() => items.ToList().GetEnumerator();
    }

    public class IntegerCollection : IEnumerable
    {
        private readonly List<int> items = new List<int>();
        public int Count => items.Count;
        public int this[int index] { get => items[index]; set => items[index] = value; }
        public int Add(int value) { items.Add(value); return items.Count - 1; }
        public bool Contains(int value) => items.Contains(value);
        public void Clear() => items.Clear();
        public IEnumerator GetEnumerator() => items.ToList().GetEnumerator();
    }

    public class DoubleCollection : IEnumerable
    {
        private readonly List<double> items = new List<double>();
        public int Count => items.Count;
        public double this[int index] { get => items[index]; set => items[index] = value; }
        public int Add(double value) { items.Add(value); return items.Count - 1; }
        public void Clear() => items.Clear();
        public IEnumerator GetEnumerator() => items.ToList().GetEnumerator();
    }
}

namespace Autodesk.AutoCAD.Runtime
{
    /// <summary>The runtime class of a managed type; overrules are registered per class.</summary>
    public sealed partial class RXClass
    {
        public Type Type { get; }
        public string Name => Type.Name;
        internal RXClass(Type type) { Type = type; }
        public override bool Equals(object o) => o is RXClass c && c.Type == Type;
        public override int GetHashCode() => Type.GetHashCode();
    }

    public abstract class RXObject : IDisposable
    {
        /// <summary>
        /// Each call builds a new RXClass, so two classes for the same type are equal only through
        /// Equals, which compares the wrapped Type.
        /// </summary>
        public static RXClass GetClass(Type type) => new RXClass(type);
        public void Dispose() { Dispose(true); }
        protected virtual void Dispose(bool disposing) { }
    }

    /// <summary>Overrules registered per class; the stand-in calls them where it does that work
    /// (drawing and grips) while Overruling is on.</summary>
    public abstract class Overrule : RXObject
    {
        private static readonly List<KeyValuePair<RXClass, Overrule>> registered = new List<KeyValuePair<RXClass, Overrule>>();
        public static bool Overruling { get; set; }
        private string xdataApp;

        public static void AddOverrule(RXClass targetClass, Overrule overrule, bool addAtHead)
        {
            var entry = new KeyValuePair<RXClass, Overrule>(targetClass, overrule);
            if (addAtHead) registered.Insert(0, entry); else registered.Add(entry);
        }
        public static void RemoveOverrule(RXClass targetClass, Overrule overrule) =>
            registered.RemoveAll(e => e.Key.Equals(targetClass) && e.Value == overrule);

        /// <summary>The overrule applies only to objects with XData of this application.</summary>
        public void SetXDataFilter(string appName) { xdataApp = appName; }

        internal bool Applies(object obj) =>
            xdataApp == null || (obj is DatabaseServices.DBObject o && o.GetXDataForApplication(xdataApp) != null);

        /// <summary>The registered overrules of type T that apply to the object, when overruling is on.</summary>
        internal static IEnumerable<T> For<T>(object obj) where T : Overrule =>
            Overruling ? registered.Where(e => e.Key.Type.IsInstanceOfType(obj) && e.Value is T && e.Value.Applies(obj)).Select(e => (T)e.Value).ToList() : Enumerable.Empty<T>();
    }
}

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public abstract class DrawableOverrule : Runtime.Overrule
    {
        /// <summary>The drawable's own graphics.</summary>
        public virtual bool WorldDraw(Drawable drawable, WorldDraw wd) => wd.Geometry.Draw(drawable);
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    using Autodesk.AutoCAD.Geometry;

    public class DBPoint : Entity
    {
        private Point3d position;
        public DBPoint() { }
        public DBPoint(Point3d position) { this.position = position; }
        public Point3d Position { get => position; set { Modifying(); position = value; } }
        public override void TransformBy(Matrix3d m) { base.TransformBy(m); position = position.TransformBy(m); }
        internal override Extents3d? ExtentsIn(Matrix3d m) => Of(new[] { position.TransformBy(m) });
        internal override FieldWriter WriteFields() { var w = base.WriteFields(); w.Add("Position", position); return w; }
        internal override void ReadFields(FieldReader r) { base.ReadFields(r); position = r.Pt("Position"); }
    }

    public enum GripStatus { GripsDone = 0, GripsToBeDeleted = 1, DimensionDataToBeDeleted = 2 }
    [Flags] public enum GetGripPointsFlags { GripPointsOnly = 1, GripPointsOnlyForStretch = 2, DisableRubberBandLine = 4 }
    [Flags] public enum MoveGripPointsFlags { Polar = 1, Osnapped = 2, Dimension = 4 }

    public class GripData
    {
        public Point3d GripPoint { get; set; }
    }

    public class GripDataCollection : IEnumerable
    {
        private readonly List<GripData> items = new List<GripData>();
        public int Count => items.Count;
        public GripData this[int index] => items[index];
        public void Add(GripData value) => items.Add(value);
        public bool Remove(GripData value) => items.Remove(value);
        public IEnumerator GetEnumerator() => items.ToList().GetEnumerator();
    }

    /// <summary>Grips are the defining points of an entity (a polyline's vertices, a line's ends, a
    /// point's position, a block reference's position); moving a grip moves that point.</summary>
    public abstract class GripOverrule : Runtime.Overrule
    {
        /// <summary>
        /// Only these four entity types get grips in this stub. Any other entity, such as a circle,
        /// arc or text, gets none here, unlike AutoCAD, where each entity type supplies its own
        /// grips.
        /// </summary>
        internal static List<Point3d> DefiningPoints(Entity e)
        {
            switch (e)
            {
                case Polyline p: return Enumerable.Range(0, p.NumberOfVertices).Select(p.GetPoint3dAt).ToList();
                case Line l: return new List<Point3d> { l.StartPoint, l.EndPoint };
                case DBPoint d: return new List<Point3d> { d.Position };
                case BlockReference b: return new List<Point3d> { b.Position };
                default: return new List<Point3d>();
            }
        }

        internal static void MovePoint(Entity e, int index, Vector3d offset)
        {
            switch (e)
            {
                case Polyline p:
                    var v = p.GetPoint2dAt(index);
                    p.SetPointAt(index, new Point2d(v.X + offset.X, v.Y + offset.Y)); break;
                case Line l:
                    if (index == 0) l.StartPoint = l.StartPoint + offset; else l.EndPoint = l.EndPoint + offset; break;
                case DBPoint d: d.Position = d.Position + offset; break;
                // A block reference has one grip, so moving it displaces the whole reference.
                case BlockReference b: b.TransformBy(Matrix3d.Displacement(offset)); break;
            }
        }

        public virtual void GetGripPoints(Entity entity, Point3dCollection gripPoints, IntegerCollection snapModes, IntegerCollection geometryIds)
        { foreach (var p in DefiningPoints(entity)) gripPoints.Add(p); }
        public virtual void GetStretchPoints(Entity entity, Point3dCollection stretchPoints) => GetGripPoints(entity, stretchPoints, null, null);
        public virtual void MoveGripPointsAt(Entity entity, IntegerCollection indices, Vector3d offset)
        { foreach (int i in indices) MovePoint(entity, i, offset); }
        public virtual void MoveStretchPointsAt(Entity entity, IntegerCollection indices, Vector3d offset) => MoveGripPointsAt(entity, indices, offset);
        public virtual void OnGripStatusChanged(Entity entity, GripStatus status) { }
        public virtual void GetGripPoints(Entity entity, GripDataCollection grips, double curViewUnitSize, int gripSize, Vector3d curViewDir, GetGripPointsFlags bitFlags)
        { foreach (var p in DefiningPoints(entity)) grips.Add(new GripData { GripPoint = p }); }
        public virtual void MoveGripPointsAt(Entity entity, GripDataCollection grips, Vector3d offset, MoveGripPointsFlags bitFlags)
        {
            // The defining points are read once before the loop, so every grip is matched against
            // the positions the entity had before any of them moved.
            var points = DefiningPoints(entity);
            foreach (GripData g in grips)
            {
                int i = points.FindIndex(p => p.IsEqualTo(g.GripPoint));
                if (i >= 0) MovePoint(entity, i, offset);
            }
        }
    }
}

namespace Autodesk.AutoCAD.EditorInput
{
    public delegate void PromptEntityResultEventHandler(object sender, PromptEntityResultEventArgs e);
    public class PromptEntityResultEventArgs : EventArgs
    {
        public PromptEntityResult Result { get; }
        internal PromptEntityResultEventArgs(PromptEntityResult result) { Result = result; }
    }
}
