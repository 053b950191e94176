// Stand-in for the SolidWorks application API (SolidWorks.Interop.sldworks): not a CAD system,
// only an application with part documents in memory whose feature tree, sketches, attributes and
// custom properties record what the code builds. A part is read and written in the stand-in's
// own plain text format (PartFile.cs), so a run can be read back.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SolidWorks.Interop.swconst;

namespace SolidWorks.Interop.sldworks
{
    public partial class SldWorks
    {
        readonly List<ModelDoc2> documents = new List<ModelDoc2>();
        int partNumber;

        public object ActiveDoc { get; private set; }

        /// <summary>Makes a part document holding only the three standard planes, as a new part does, and makes it the active one.</summary>
        public object NewPart()
        {
            var part = new PartDoc(this) { Title = "Part" + (++partNumber) };
            part.AddStandardPlanes();
            documents.Add(part);
            ActiveDoc = part;
            return part;
        }

        /// <summary>Opens a part written in the stand-in's text format; null when the file is missing.</summary>
        public ModelDoc2 OpenDoc6(string FileName, int Type, int Options, string Configuration, ref int Errors, ref int Warnings)
        {
            if (!File.Exists(FileName)) { Errors = 1; return null; }
            var part = (PartDoc)NewPart();
            PartFile.Read(part, FileName);
            return part;
        }

        /// <summary>Folder of the application's executable: here the stand-in's own folder.</summary>
        public string GetExecutablePath() { return Path.GetDirectoryName(typeof(SldWorks).Assembly.Location); }

        /// <summary>Closes the application: its documents are dropped.</summary>
        public void ExitApp() { documents.Clear(); ActiveDoc = null; }

        /// <summary>A new definition, to be given its parameters and registered before it makes instances (each call makes another).</summary>
        public object DefineAttribute(string Name) => new AttributeDef(Name);

        public object GetMathUtility() => new MathUtility();
    }

    public partial class ModelDoc2
    {
        internal readonly SldWorks App;
        internal readonly List<Feature> Features = new List<Feature>();
        internal readonly SelectionMgr Selection;
        internal string Title;
        internal string PathName = "";
        internal Feature LastFeatureAdded;
        Feature activeSketch;

        internal ModelDoc2(SldWorks app)
        {
            App = app;
            Selection = new SelectionMgr(this);
            FeatureManager = new FeatureManager(this);
            Extension = new ModelDocExtension(this);
        }

        public FeatureManager FeatureManager { get; }
        public ModelDocExtension Extension { get; }
        public object SelectionManager => Selection;
        public ModelView ActiveView { get; } = new ModelView();

        public object FirstFeature() => Features.FirstOrDefault();
        public object FeatureByName(string Name) => FindFeature(Name);
        public new int GetType() => (int)SolidWorks.Interop.swconst.swDocumentTypes_e.swDocPART;
        public void ClearSelection2(bool All) => Selection.Selected.Clear();
        public bool EditRebuild3() => true;
        public object GetActiveSketch2() => activeSketch?.Specific;

        /// <summary>Opens a new sketch ("ProfileFeature") for drawing, or closes the open one.</summary>
        public void InsertSketch2(bool UpdateEditRebuild)
        {
            if (activeSketch != null) { CloseSketch(); return; }
            var sketch = new Sketch { Reference = Selection.Selected.Select(s => (s.Key as Feature)?.Specific as RefPlane ?? s.Key).FirstOrDefault(o => o is Face2 || o is RefPlane) };
            sketch.PlaceOn(RefPlane.FromSelection(this));
            activeSketch = AddFeature(null, "ProfileFeature", "Sketch", sketch);
        }

        internal void CloseSketch() => activeSketch = null;

        public SketchSegment CreateLine2(double X1, double Y1, double Z1, double X2, double Y2, double Z2)
        {
            var sketch = (Sketch)GetActiveSketch2();
            if (sketch == null) return null;
            var line = new SketchLine { Sketch = sketch, Start = sketch.AddPoint(X1, Y1, Z1), End = sketch.AddPoint(X2, Y2, Z2), SegmentType = (int)SolidWorks.Interop.swconst.swSketchSegments_e.swSketchLINE };
            sketch.Segments.Add(line);
            return line;
        }

        public SketchPoint CreatePoint2(double X, double Y, double Z) => ((Sketch)GetActiveSketch2())?.AddPoint(X, Y, Z);

        internal void RaiseNewSelection() => (this as PartDoc)?.OnNewSelection();
        public string GetTitle() => Title;
        public string GetPathName() => PathName;

        /// <summary>Writes the part in the stand-in's text format.</summary>
        public bool SaveAs3(string NewName, int SaveAsVersion, int Options)
        {
            PartFile.Write(this, NewName);
            PathName = NewName;
            return true;
        }

        /// <summary>Adds a feature to the tree (top level when owner is null) with a unique name.</summary>
        internal Feature AddFeature(Feature owner, string typeName, string baseName, object specific)
        {
            var feature = new Feature(this, owner, typeName, UniqueName(baseName), specific);
            var sketch = specific as Sketch;
            if (sketch != null) sketch.Feature = feature;
            (owner == null ? Features : owner.Children).Add(feature);
            if (owner == null) LastFeatureAdded = feature;
            return feature;
        }

        internal string UniqueName(string baseName)
        {
            if (FindFeature(baseName) == null) return baseName;
            int i = 1;
            while (FindFeature(baseName + i) != null) i++;
            return baseName + i;
        }

        /// <summary>Puts the standard planes first in the tree: Front (XY), Top (ZX), Right (YZ), through the origin.</summary>
        internal void AddStandardPlanes()
        {
            var names = new[] { "Front Plane", "Top Plane", "Right Plane" };
            for (int i = 0; i < 3; i++)
            {
                var plane = new RefPlane { Normal = new double[] { i == 2 ? 1 : 0, i == 1 ? 1 : 0, i == 0 ? 1 : 0 } };
                plane.Feature = new Feature(this, null, "RefPlane", names[i], plane);
                Features.Insert(i, plane.Feature);
            }
        }

        internal IEnumerable<Feature> AllFeatures() => Features.SelectMany(f => f.SelfAndDescendants());

        internal Feature FindFeature(string name) => AllFeatures().FirstOrDefault(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase));
    }

    public partial class PartDoc : ModelDoc2
    {
        internal PartDoc(SldWorks app) : base(app) { }

        public event DPartDocEvents_NewSelectionNotifyEventHandler NewSelectionNotify;
        internal void OnNewSelection() => NewSelectionNotify?.Invoke();
    }
}

// Stand-in for the SolidWorks API parts the cavity commands of 001 call (SolidWorks.Interop.sldworks):
// temporary bodies from primitives, advanced-hole element data, notes, pick points of a selection.
namespace SolidWorks.Interop.sldworks
{
    public partial class SldWorks
    {
        public object GetModeler() => new Modeler();
    }

    /// <summary>Makes temporary bodies; a body here is the list of primitives it is made of.</summary>
    public partial class Modeler
    {
        /// <summary>Cylinder: base point (0-2), axis (3-5), radius (6), length (7).</summary>
        public object CreateBodyFromCyl(object CylParams) => new Body2(new Primitive("Cylinder", (double[])CylParams));
        /// <summary>Cone: base point (0-2), axis (3-5), base radius (6), top radius (7), length (8).</summary>
        public object CreateBodyFromCone(object ConeParams) => new Body2(new Primitive("Cone", (double[])ConeParams));
    }

    internal class Primitive
    {
        internal readonly string Kind;
        internal readonly double[] Parameters;
        internal Primitive(string kind, double[] parameters) { Kind = kind; Parameters = (double[])parameters.Clone(); }
    }

    public partial class Body2
    {
        internal readonly List<Primitive> Primitives = new List<Primitive>();
        internal Feature Feature;
        internal Body2(params Primitive[] primitives) { Primitives.AddRange(primitives); }

        /// <summary>Only the union (SWBODYADD) is kept: one body of both bodies' primitives.</summary>
        public object Operations2(int OperationType, Body2 ToolBody, out int ErrorCode)
        {
            ErrorCode = 0;
            if (OperationType != (int)SolidWorks.Interop.swconst.swBodyOperationType_e.SWBODYADD) { ErrorCode = 1; return null; }
            return new[] { new Body2(Primitives.Concat(ToolBody.Primitives).ToArray()) };
        }
        public object GetFeatures() => Feature == null ? null : new object[] { Feature };
        public object GetFirstFace() => Feature?.Faces.FirstOrDefault();
    }

    /// <summary>One element of an advanced hole (hole-wizard) feature, as CreateAdvancedHoleElementData makes it.</summary>
    public partial class AdvancedHoleElementData
    {
        public double BlindDepth { get; set; }
        public double Diameter { get; set; }
        public bool DiameterOverride { get; set; }
        public int EndCondition { get; set; }
        public int FastenerType { get; set; }
        public int Orientation { get; set; }
        public string Size { get; set; } = "";
        public int Standard { get; set; }
    }

    public partial class StraightElementData : AdvancedHoleElementData
    {
        public double DrillPointAngle { get; set; }
        public bool DrillPointAngleOverride { get; set; }
        public int EndShape { get; set; }
    }

    public partial class CountersinkElementData : AdvancedHoleElementData
    {
        public double Angle { get; set; }
        public bool AngleOverride { get; set; }
        public bool EndConditionOverride { get; set; }
    }

    public partial class ModelDocExtension
    {
        /// <summary>1: countersink element, 2: straight element; null for other kinds.</summary>
        public object CreateAdvancedHoleElementData(int ElementType) =>
            ElementType == 1 ? new CountersinkElementData() : ElementType == 2 ? (object)new StraightElementData() : null;
    }

    /// <summary>A note: a "Note" feature in the tree holding its text and position.</summary>
    public partial class Note
    {
        internal Feature Feature;
        internal string Text;
        readonly NoteAnnotation annotation = new NoteAnnotation();
        public bool SetName(string Name) { Feature.Name = Feature.Doc.UniqueName(Name); return true; }
        public string GetName() => Feature.Name;
        public string GetText() => Text;
        public object GetAnnotation() => annotation;
    }

    public partial class NoteAnnotation
    {
        internal double[] Position = { 0, 0, 0 };
        public bool SetPosition(double X, double Y, double Z) { Position = new[] { X, Y, Z }; return true; }
        public object GetPosition() => Position.ToArray();
    }

    public partial class ModelDoc2
    {
        public object InsertNote(string Text)
        {
            var note = new Note { Text = Text };
            note.Feature = AddFeature(null, "Note", "Note", note);
            return note;
        }

        /// <summary>Deletes the selected features.</summary>
        public void EditDelete() => Extension.DeleteSelection2(0);

        /// <summary>Shows the selected sketches again.</summary>
        public void UnblankSketch() { foreach (var f in SelectedObjects.OfType<Feature>()) f.Hidden = false; }
    }

    public partial class SelectionMgr
    {
        internal readonly Dictionary<object, double[]> PickPoints = new Dictionary<object, double[]>();

        /// <summary>Where the selected item was picked (model coordinates); null when not picked at a point.</summary>
        public object GetSelectionPoint2(int Index, int Mark)
        {
            var item = GetSelectedObject6(Index, Mark);
            double[] point;
            return item != null && PickPoints.TryGetValue(item, out point) ? new MathPoint { ArrayData = point.ToArray() } : null;
        }
    }
}

namespace SolidWorks.Interop.swconst
{
    public enum swBodyOperationType_e { SWBODYINTERSECT = 15901, SWBODYCUT = 15902, SWBODYADD = 15903 }
}

// Stand-in for the SolidWorks API (SolidWorks.Interop.sldworks): the members the cavity engine of
// 001 calls besides those of the other files: ids and persistent references, relations, rays,
// hole-wizard (advanced hole) features, reordering, texts, edges and bodies.
namespace SolidWorks.Interop.sldworks
{
    public abstract partial class Entity
    {
        /// <summary>The entity as it stays valid across rebuilds: here every entity does.</summary>
        public object GetSafeEntity() => this;

        /// <summary>What kind of entity it is, as a selection type.</summary>
        public new int GetType() =>
            this is Face2 ? (int)swSelectType_e.swSelFACES : this is RefPlane ? (int)swSelectType_e.swSelDATUMPLANES
            : this is Edge ? (int)swSelectType_e.swSelEDGES : (int)swSelectType_e.swSelBODYFEATURES;
    }

    public partial class Feature
    {
        public int GetID() => Id;
        /// <summary>A feature of the stand-in is never in error: 0.</summary>
        public int GetErrorCode() => 0;
        public int GetErrorCode2(out bool IsWarning) { IsWarning = false; return 0; }
        public int GetFaceCount() => (GetFaces() as object[])?.Length ?? 0;
        /// <summary>A revolve cut's axis: "Line1" of its sketch, its first line, as the program selects it for the cut (and draws a centreline first).</summary>
        internal SketchSegment RevolveAxis => TypeName == "RevCut" ? Children.Select(f => f.Specific).OfType<Sketch>().SelectMany(k => k.Segments).OfType<SketchLine>().FirstOrDefault() : null;

        /// <summary>Takes a changed definition back: an advanced hole's elements, a revolve's angle.</summary>
        public bool ModifyDefinition(object Definition, object TopDoc, object Component)
        {
            if (Definition is AdvancedHoleFeatureData) Specific = Definition;
            var revolve = Definition as RevolveFeatureData2;
            if (revolve != null && Specific is RevolveFeatureData) ((RevolveFeatureData)Specific).Angle = revolve.Angle;
            return Definition != null;
        }
    }

    /// <summary>The definition of an advanced hole: its elements from the near side.</summary>
    public partial class AdvancedHoleFeatureData
    {
        internal object[] NearSideElements = new object[0];
        public bool AccessSelections(object TopDoc, object Component) => true;
        public void ReleaseSelectionAccess() { }
        public object GetNearSideElements() => NearSideElements.ToArray();
        public bool SetNearSideElements(object Elements) { NearSideElements = Unwrap(Elements); return true; }

        internal static object[] Unwrap(object elements) =>
            ((Array)elements).Cast<object>().Select(e => e is System.Runtime.InteropServices.DispatchWrapper ? ((System.Runtime.InteropServices.DispatchWrapper)e).WrappedObject : e).ToArray();
    }

    public partial class FeatureManager
    {
        /// <summary>
        /// A hole-wizard feature ("AdvHoleWzd") of the elements on the selected face or plane;
        /// null, with Errors 1, when nothing is selected to place it on or there are no elements.
        /// </summary>
        public Feature AdvancedHole(object NearSideElements, object FarSideElements, bool UseBaselineDimension, bool CustomizeCallout, out int Errors)
        {
            var placement = doc.Selection.Selected.Select(s => s.Key).FirstOrDefault(o => o is Face2 || o is RefPlane || (o as Feature)?.Specific is RefPlane);
            var elements = NearSideElements == null ? new object[0] : AdvancedHoleFeatureData.Unwrap(NearSideElements);
            Errors = placement == null || elements.Length == 0 ? 1 : 0;
            if (Errors != 0) return null;
            var hole = doc.AddFeature(null, "AdvHoleWzd", "Advanced Hole", new AdvancedHoleFeatureData { NearSideElements = elements });
            var owner = (placement as Feature) ?? (placement as Face2)?.Owner ?? (placement as RefPlane)?.Feature;
            if (owner != null) hole.Parents.Add(owner);
            doc.Selection.Selected.Clear();
            return hole;
        }
    }

    public partial class Dimension
    {
        internal double[] Direction = { 1, 0, 0 };
        /// <summary>The value in the part's unit, millimetres.</summary>
        public double Value { get => SystemValue * 1000; set => SystemValue = value / 1000; }
        public object DimensionLineDirection => new MathVector { Data = Direction.ToArray() };
    }

    public partial class EquationMgr
    {
        /// <summary>Removes the equation at the index; 1 when there was one, else 0.</summary>
        public int Delete(int Index)
        {
            if (Index < 0 || Index >= Equations.Count) return 0;
            Equations.RemoveAt(Index);
            return 1;
        }
    }

    /// <summary>A curve of an edge: a circle (centre, axis, radius) or a line (start, direction).</summary>
    public partial class Curve
    {
        internal double[] Center, Axis = { 0, 0, 1 };
        internal double Radius;
        internal double[] Start, End;
        public bool IsCircle() => Center != null;
        public object CircleParams => Center == null ? null : Center.Concat(Axis).Concat(new[] { Radius }).ToArray();
        public object LineParams => Start == null ? null : Start.Concat(MathVector.Combine(End, Start, -1)).ToArray();
    }

    public partial class Edge
    {
        internal Curve Curve = new Curve();
        public object GetCurve() => Curve;
        /// <summary>Start point (0-2) and end point (3-5) of the edge; a circle starts and ends on its rim.</summary>
        public object GetCurveParams2()
        {
            var start = Curve.Start ?? MathVector.Combine(Curve.Center, PerpendicularTo(Curve.Axis), Curve.Radius);
            var end = Curve.End ?? start;
            return start.Concat(end).ToArray();
        }

        static double[] PerpendicularTo(double[] axis)
        {
            var x = Math.Abs(axis[0]) < 0.9 ? new double[] { 1, 0, 0 } : new double[] { 0, 1, 0 };
            var p = MathVector.Combine(x, axis, -(x[0] * axis[0] + x[1] * axis[1] + x[2] * axis[2]));
            double length = Math.Sqrt(p.Sum(v => v * v));
            return p.Select(v => v / length).ToArray();
        }
    }

    public partial class Face2
    {
        internal readonly List<Edge> Edges = new List<Edge>();
        public object GetEdges() => Edges.Cast<object>().ToArray();
    }

    public partial class ModelDoc2
    {
        internal readonly List<object> PersistedObjects = new List<object>();
        internal bool Locked, AutoSolve = true;
        SketchManager sketchManager;

        public SketchManager SketchManager => sketchManager ?? (sketchManager = new SketchManager(this));
        /// <summary>While locked the user can do nothing in the part.</summary>
        public void Lock() => Locked = true;
        public void AutoSolveToggle() => AutoSolve = !AutoSolve;
        /// <summary>0: the application is not blocked.</summary>
        public int GetBlockingState() => 0;
        public bool DeleteSelection(bool Confirm) => Extension.DeleteSelection2(0);
        public bool SetUserPreferenceToggle(int UserPreferenceValue, bool OnFlag) { App.SetUserPreferenceToggle(UserPreferenceValue, OnFlag); return true; }

        /// <summary>The solid bodies: one per base feature ("Extrusion", "BaseBody"); null when there is none.</summary>
        public object GetBodies2(int BodyType, bool BVisibleOnly)
        {
            var bodies = Features.Where(f => f.TypeName == "Extrusion" || f.TypeName == "BaseBody").Select(f => (object)new Body2 { Feature = f }).ToArray();
            return bodies.Length == 0 ? null : bodies;
        }

        /// <summary>A reference axis through the two selected points, along the selected line, or where the two selected planes meet.</summary>
        public bool InsertAxis2(bool AutoSize)
        {
            var selected = SelectedObjects.ToList();
            var points = selected.OfType<SketchPoint>().Select(p => p.Model).ToList();
            var line = selected.OfType<SketchSegment>().FirstOrDefault();
            if (line != null) { points.Clear(); points.Add(line.Start.Model); points.Add(line.End.Model); }
            var planes = selected.OfType<Feature>().Select(f => f.Specific).OfType<RefPlane>().ToList();
            if (points.Count < 2 && planes.Count == 2) points = planes[0].Intersection(planes[1]);
            if (points.Count < 2) return false;
            var axis = new RefAxis();
            axis.Feature = AddFeature(null, "RefAxis", "Axis", axis);
            axis.Feature.Parents.AddRange(planes.Select(p => p.Feature).Concat(selected.OfType<SketchPoint>().Select(p => p.Sketch.Feature).Concat(selected.OfType<SketchSegment>().Select(s => s.Sketch.Feature))).Distinct());
            axis.Points = points.Take(2).ToArray();
            Selection.Selected.Clear();
            return true;
        }

        /// <summary>A radius dimension of the selected arc in the open sketch.</summary>
        public DisplayDimension AddRadialDimension2(double X, double Y, double Z)
        {
            var arc = SelectedObjects.OfType<SketchArc>().FirstOrDefault();
            if (ActiveSketch == null || arc == null) return null;
            return new DisplayDimension(ActiveSketch.Feature.AddDimension(Math.Sqrt(MathVector.Combine(arc.Start.Position, arc.Center.Position, -1).Sum(v => v * v))));
        }

        /// <summary>A text in the open sketch at the point (sketch coordinates); null when no sketch is open.</summary>
        public SketchText InsertSketchText(double PtX, double PtY, double PtZ, string Text, int Alignment, int FlipDirection, int HorizontalMirror, int WidthFactor, int SpaceBetweenChars)
        {
            if (ActiveSketch == null) return null;
            var text = new SketchText { Sketch = ActiveSketch, Start = ActiveSketch.AddPoint(PtX, PtY, PtZ), Text = Text ?? "", SegmentType = (int)swSketchSegments_e.swSketchTEXT };
            text.End = text.Start;
            ActiveSketch.Segments.Add(text);
            return text;
        }

        /// <summary>Moves the feature to just after the other one in the tree.</summary>
        public bool ReorderFeature(string FeatureToMove, string MoveAfterFeature) => Extension.ReorderFeature(FeatureToMove, MoveAfterFeature, (int)swMoveLocation_e.swMoveAfter);

        /// <summary>Selects by rays: each ray is 7 numbers (point, direction, radius); true when every ray hit.</summary>
        public bool MultiSelectByRay(object RayPoints, int TypeWanted, bool Append)
        {
            var values = ((Array)RayPoints).Cast<object>().Select(Convert.ToDouble).ToArray();
            bool all = values.Length >= 7;
            for (int i = 0; i + 6 < values.Length; i += 7)
                all &= Extension.SelectByRay(values[i], values[i + 1], values[i + 2], values[i + 3], values[i + 4], values[i + 5], values[i + 6], TypeWanted, Append || i > 0, 0, 0);
            return all;
        }
    }

    public partial class RefAxis
    {
        internal double[][] Points;
        /// <summary>An axis or plane stands for its feature where a feature is asked for.</summary>
        public static implicit operator Feature(RefAxis axis) => axis?.Feature;
    }

    public partial class RefPlane
    {
        public static implicit operator Feature(RefPlane plane) => plane?.Feature;

        /// <summary>Two points a unit apart on the line where this plane meets the other one (none when they are parallel).</summary>
        internal List<double[]> Intersection(RefPlane other)
        {
            MathVector n1 = new MathVector { Data = Normal }, n2 = new MathVector { Data = other.Normal };
            var direction = (MathVector)n1.Cross(n2);
            double square = direction.Dot(direction);
            if (square < 1e-24) return new List<double[]>();
            double d1 = n1.Dot(new MathVector { Data = Origin }), d2 = n2.Dot(new MathVector { Data = other.Origin });
            // The point of the line nearest the origin: (d1 (n2 x u) + d2 (u x n1)) / |u|^2.
            var point = MathVector.Combine(((MathVector)n2.Cross(direction)).Data.Select(v => v * d1 / square).ToArray(), ((MathVector)direction.Cross(n1)).Data, d2 / square);
            return new List<double[]> { point, MathVector.Combine(point, direction.Data, 1 / Math.Sqrt(square)) };
        }
    }

    public partial class ModelDocExtension
    {
        /// <summary>A reference that finds the object again: its number in the part's list.</summary>
        public object GetPersistReference3(object DispatchObject)
        {
            if (DispatchObject == null) return null;
            int i = doc.PersistedObjects.IndexOf(DispatchObject);
            if (i < 0) { doc.PersistedObjects.Add(DispatchObject); i = doc.PersistedObjects.Count - 1; }
            return BitConverter.GetBytes(i);
        }

        public object GetObjectByPersistReference3(object PersistId, out int ErrorCode)
        {
            var bytes = PersistId as byte[];
            int i = bytes == null || bytes.Length != 4 ? -1 : BitConverter.ToInt32(bytes, 0);
            ErrorCode = i >= 0 && i < doc.PersistedObjects.Count ? 0 : 1;
            return ErrorCode == 0 ? doc.PersistedObjects[i] : null;
        }

        /// <summary>Moves a top-level feature after (3) or before (other values) another one.</summary>
        public bool ReorderFeature(string FeatureName, string OwnerFeatureName, int MoveLocation)
        {
            var feature = doc.FindFeature(FeatureName);
            var target = doc.FindFeature(OwnerFeatureName);
            if (feature == null || target == null || feature == target || feature.Owner != null || target.Owner != null) return false;
            doc.Features.Remove(feature);
            doc.Features.Insert(doc.Features.IndexOf(target) + (MoveLocation == (int)swMoveLocation_e.swMoveAfter ? 1 : 0), feature);
            return true;
        }

        /// <summary>
        /// Selects the nearest face whose plane the ray meets ahead of its start (within the
        /// radius behind it), picked where the ray meets it; faces only (type 2). False when no face is met.
        /// </summary>
        public bool SelectByRay(double PointX, double PointY, double PointZ, double DirX, double DirY, double DirZ, double Radius, int TypeWanted, bool Append, int Mark, int Option)
        {
            if (TypeWanted != (int)swSelectType_e.swSelFACES) return false;
            var start = new[] { PointX, PointY, PointZ };
            var direction = new[] { DirX, DirY, DirZ };
            Face2 nearest = null;
            double best = double.MaxValue;
            foreach (var face in doc.AllFeatures().SelectMany(f => ((object[])f.GetFaces() ?? new object[0]).Cast<Face2>()))
            {
                double along = direction[0] * face.NormalData[0] + direction[1] * face.NormalData[1] + direction[2] * face.NormalData[2];
                if (Math.Abs(along) < 1e-12) continue;
                var offset = MathVector.Combine(face.PointData, start, -1);
                double t = (offset[0] * face.NormalData[0] + offset[1] * face.NormalData[1] + offset[2] * face.NormalData[2]) / along;
                if (t >= -Radius && t < best) { best = t; nearest = face; }
            }
            if (nearest == null || !doc.Selection.Select(nearest, Append, Mark)) return false;
            // The pick point is where the ray meets the face.
            doc.Selection.PickPoints[nearest] = MathVector.Combine(start, direction, best);
            return true;
        }
    }

    /// <summary>Draws into the open sketch.</summary>
    public partial class SketchManager
    {
        readonly ModelDoc2 doc;
        internal SketchManager(ModelDoc2 doc) { this.doc = doc; }
        public SketchPoint CreatePoint(double X, double Y, double Z) => doc.CreatePoint2(X, Y, Z);
        public bool AddToDB { get => doc.AddToDB; set => doc.AddToDB = value; }
    }

    public partial class Sketch
    {
        static int lastId;
        readonly int id = ++lastId;
        internal bool AutomaticSolve = true;
        public int GetID() => id;
        public void SetAutomaticSolve(bool Solve) => AutomaticSolve = Solve;
        internal IEnumerable<SketchRelation> RelationsOf(object entity) => Relations.Where(r => r.Entities.Contains(entity));
        internal readonly int[] NextIds = { 0 };
    }

    public partial class SketchPoint
    {
        int id;
        /// <summary>The point's id in its sketch: two numbers.</summary>
        public object GetID() => new[] { 1, id == 0 ? (id = ++Sketch.NextIds[0]) : id };
        public bool DeSelect() => Sketch.Feature.Doc.Selection.Selected.RemoveAll(s => s.Key == this) > 0;
        public int GetRelationsCount() => Sketch.RelationsOf(this).Count();
        public object GetRelations() { var r = Sketch.RelationsOf(this).Cast<object>().ToArray(); return r.Length == 0 ? null : r; }
    }

    public partial class SketchSegment
    {
        int id;
        public object GetID() => new[] { 2, id == 0 ? (id = ++Sketch.NextIds[0]) : id };
        public bool DeSelect() => Sketch.Feature.Doc.Selection.Selected.RemoveAll(s => s.Key == this) > 0;
        public object GetRelations() { var r = Sketch.RelationsOf(this).Cast<object>().ToArray(); return r.Length == 0 ? null : r; }
        /// <summary>Colour as red + 256 green + 65536 blue; 0 is the default colour.</summary>
        public int Color { get; set; }
        /// <summary>The text of a text segment; "" for other segments.</summary>
        public string Text { get; set; } = "";
        internal readonly TextFormat Format = new TextFormat();
        public object GetTextFormat() => Format;
        public bool SetTextFormat(bool UseDoc, object TextFormat) { if (!UseDoc) Format.CopyFrom((TextFormat)TextFormat); return true; }
    }

    /// <summary>A text in a sketch, placed at its point.</summary>
    public partial class SketchText : SketchSegment
    {
        public object GetCoordinates() => Start?.Position;
    }

    public partial class SketchArc
    {
        public object GetCenterPoint2() => Center;
    }

    public partial class SketchRelation
    {
        static readonly Dictionary<string, swConstraintType_e> Named = new Dictionary<string, swConstraintType_e>(StringComparer.OrdinalIgnoreCase)
        {
            ["sgHORIZONTAL2D"] = swConstraintType_e.swConstraintType_HORIZONTAL, ["sgVERTICAL2D"] = swConstraintType_e.swConstraintType_VERTICAL,
            ["sgCOINCIDENT"] = swConstraintType_e.swConstraintType_COINCIDENT, ["sgFIXED"] = swConstraintType_e.swConstraintType_FIXED,
            ["sgPARALLEL"] = swConstraintType_e.swConstraintType_PARALLEL, ["sgPERPENDICULAR"] = swConstraintType_e.swConstraintType_PERPENDICULAR,
            ["sgCOLINEAR"] = swConstraintType_e.swConstraintType_COLINEAR, ["sgTANGENT"] = swConstraintType_e.swConstraintType_TANGENT,
        };

        public int GetRelationType()
        {
            swConstraintType_e type;
            return Type != 0 || Name == null || !Named.TryGetValue(Name, out type) ? Type : (int)type;
        }

        public object GetDefinitionEntities() => Entities.ToArray();
    }

    public partial class TextFormat
    {
        /// <summary>Character height in metres.</summary>
        public double CharHeight { get; set; } = 0.005;
        public bool Italic { get; set; }
        public bool Underline { get; set; }
        public bool Strikeout { get; set; }
        public string TypeFaceName { get; set; } = "Arial";
    }

    public partial class SldWorks
    {
        static readonly Frame frame = new Frame();
        public Frame IFrameObject() => frame;
        /// <summary>Whether two references name the same model object; the stand-in's safe entities are the objects themselves.</summary>
        public int IsSame(object object1, object object2) => (int)(ReferenceEquals(object1, object2) ? swObjectEquality.swObjectSame : swObjectEquality.swObjectNotSame);
    }

    public partial class Frame
    {
        readonly StatusBarPane statusBar = new StatusBarPane();
        public StatusBarPane GetStatusBarPane() => statusBar;
    }

    public partial class StatusBarPane
    {
        public bool Visible { get; set; }
        public string Text { get; set; } = "";
    }
}

namespace SolidWorks.Interop.swconst
{
    public enum swObjectEquality { swObjectNotSame = 0, swObjectSame = 1 }
    public enum swBodyType_e { swAllBodies = -1, swSolidBody = 0, swSheetBody = 1 }
    public enum swDeleteSelectionOptions_e { swDelete_Absorbed = 1, swDelete_Children = 2 }
    public enum swRefPlaneReferenceConstraints_e { swRefPlaneReferenceConstraint_Parallel = 1, swRefPlaneReferenceConstraint_Perpendicular = 2, swRefPlaneReferenceConstraint_Coincident = 4, swRefPlaneReferenceConstraint_Distance = 8 }
    public enum swSETValue_e { swSetValue_InThisConfiguration = 1, swSetValue_InAllConfigurations = 2 }
    public enum swSetValueInConfiguration_e { swSetValue_UseCurrentSetting = 0, swSetValue_InThisConfiguration = 1, swSetValue_InAllConfigurations = 2 }
    public enum swSetValueReturnStatus_e { swSetValue_Successful = 0, swSetValue_Failure = 1 }
    public enum swSelectOption_e { swSelectOptionDefault = 0, swSelectOptionExtensive = 1 }
    public enum swStartConditions_e { swStartSketchPlane = 0, swStartOffset = 1 }
    public enum swTextAlignmentVertical_e { swTextAlignmentTop = 0, swTextAlignmentMiddle = 1, swTextAlignmentBottom = 2 }
    public enum swTextJustification_e { swTextJustificationLeft = 1, swTextJustificationCenter = 2, swTextJustificationRight = 3 }
    public enum swTreeControlItemType_e { swFeatureManagerItem_Feature = 1, swFeatureManagerItem_Component = 2 }
    public enum swUserPreferenceToggle_e { swInputDimValOnCreate = 10, swSketchInference = 11, swShowSketch = 12, swConstrainWhenCreatingNewSketches = 13 }
    public enum swMoveLocation_e { swMoveToFolder = 1, swMoveAfter = 3, swMoveBefore = 4 }
}

// Stand-in for the SolidWorks feature tree, attributes and sketches (SolidWorks.Interop.sldworks).
namespace SolidWorks.Interop.sldworks
{
    public partial class Feature
    {
        internal readonly ModelDoc2 Doc;
        internal Feature Owner;
        internal readonly List<Feature> Children = new List<Feature>();
        internal readonly string TypeName;
        internal object Specific;
        internal bool Suppressed;

        internal Feature(ModelDoc2 doc, Feature owner, string typeName, string name, object specific)
        {
            Doc = doc; Owner = owner; TypeName = typeName; Name = name; Specific = specific;
        }

        public string Name { get; set; }
        public string GetTypeName() => TypeName;
        public string GetTypeName2() => TypeName;
        public object GetSpecificFeature2() => Specific;
        public object GetFirstSubFeature() => Children.FirstOrDefault();
        public object GetNextSubFeature() => Owner == null ? null : Next(Owner.Children);
        public object GetNextFeature() => Owner == null ? Next(Doc.Features) : null;
        public object GetOwnerFeature() => Owner;
        public bool Select2(bool Append, int Mark) => Doc.Selection.Select(this, Append, Mark);

        internal Feature MoveTo(Feature owner) { Owner = owner; return this; }

        Feature Next(List<Feature> siblings)
        {
            int i = siblings.IndexOf(this);
            return i >= 0 && i + 1 < siblings.Count ? siblings[i + 1] : null;
        }

        internal IEnumerable<Feature> SelfAndDescendants() => new[] { this }.Concat(Children.SelectMany(c => c.SelfAndDescendants()));
    }

    /// <summary>A named set of typed parameters; instances can be made only once it is registered.</summary>
    public partial class AttributeDef
    {
        internal readonly string Name;
        internal readonly Dictionary<string, int> ParameterTypes = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
        internal bool Registered;

        internal AttributeDef(string name) { Name = name; }

        public bool AddParameter(string NameIn, int Type, double DefaultValue, int Options)
        {
            if (Registered || ParameterTypes.ContainsKey(NameIn)) return false;
            ParameterTypes[NameIn] = Type;
            return true;
        }

        public bool Register()
        {
            if (Registered) return false;
            Registered = true;
            return true;
        }

        /// <summary>
        /// Makes an attribute on the owner: a feature's attribute stands as its sub-feature, any
        /// other owner's at the top of the tree. Null when unregistered or the name is taken.
        /// </summary>
        public Attribute CreateInstance5(ModelDoc2 OwnerDoc, object OwnerObj, string NameIn, int Options, int ConfigurationOption)
        {
            if (!Registered || OwnerDoc.FindFeature(NameIn) != null) return null;
            var attribute = new Attribute(this, OwnerObj);
            attribute.Feature = OwnerDoc.AddFeature(OwnerObj as Feature, "Attribute", NameIn, attribute);
            return attribute;
        }
    }

    public partial class Attribute
    {
        internal readonly AttributeDef Definition;
        internal readonly object Entity;
        internal readonly Dictionary<string, Parameter> Parameters = new Dictionary<string, Parameter>(StringComparer.OrdinalIgnoreCase);
        internal Feature Feature;

        internal Attribute(AttributeDef definition, object entity)
        {
            Definition = definition; Entity = entity;
            foreach (var p in definition.ParameterTypes) Parameters[p.Key] = new Parameter(p.Value);
        }

        public object GetParameter(string NameIn)
        {
            Parameter parameter;
            return Parameters.TryGetValue(NameIn, out parameter) ? parameter : null;
        }

        public string GetName() => Feature.Name;
        public object GetEntity() => Entity;
        public object GetDefinition() => Definition;

        public bool Delete(bool WhatToNotify)
        {
            var siblings = Feature.Owner == null ? Feature.Doc.Features : Feature.Owner.Children;
            return siblings.Remove(Feature);
        }
    }

    /// <summary>One attribute parameter; numbers and text share one stored value.</summary>
    public partial class Parameter
    {
        internal readonly int Type;
        internal string Value = "";

        internal Parameter(int type) { Type = type; }

        public string GetStringValue() => Value;
        public double GetDoubleValue() { double d; return double.TryParse(Value, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out d) ? d : 0; }
        public bool SetStringValue2(string StringValue, int ConfigurationOption, string ConfigurationName) { Value = StringValue ?? ""; return true; }
        public bool SetDoubleValue2(double DoubleValue, int ConfigurationOption, string ConfigurationName = "") { Value = DoubleValue.ToString("R", System.Globalization.CultureInfo.InvariantCulture); return true; }
    }

    public partial class Sketch
    {
        internal readonly List<SketchPoint> Points = new List<SketchPoint>();
        internal readonly List<SketchSegment> Segments = new List<SketchSegment>();

        internal SketchPoint AddPoint(double x, double y, double z)
        {
            var point = new SketchPoint { X = x, Y = y, Z = z, Sketch = this };
            Points.Add(point);
            return point;
        }

        public object GetSketchSegments() => Segments.Cast<object>().ToArray();

        public int GetSketchPointsCount2() => Points.Count;
        public object GetSketchPoints2() => Points.Cast<object>().ToArray();
    }

    public partial class SketchPoint
    {
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }
        public bool SetCoords(double X, double Y, double Z) { this.X = X; this.Y = Y; this.Z = Z; return true; }
    }
}

// Stand-in for the SolidWorks math utilities (SolidWorks.Interop.sldworks): points, vectors and
// transforms with real math. A transform's ArrayData is 16 numbers: a 3x3 rotation by rows (0-8),
// a translation (9-11), a scale (12) and three unused; a point p becomes scale * (p x R) + t, a
// vector v becomes scale * (v x R).
namespace SolidWorks.Interop.sldworks
{
    public partial class MathUtility
    {
        public object CreatePoint(object ArrayDataIn) => new MathPoint { ArrayData = ArrayDataIn };
        public object CreateVector(object ArrayDataIn) => new MathVector { ArrayData = ArrayDataIn };
        public object CreateTransform(object ArrayDataIn) => new MathTransform { ArrayData = ArrayDataIn };

        /// <summary>A rotation by Angle (radians) about the axis through Point along Axis.</summary>
        public object CreateTransformRotateAxis(object Point, object Axis, double Angle)
        {
            var p = ((MathPoint)Point).Data;
            var a = ((MathVector)((MathVector)Axis).Normalise()).Data;
            double c = Math.Cos(Angle), s = Math.Sin(Angle), t = 1 - c;
            // Row-vector form: p' = p x R, so R is the transpose of the column rotation matrix.
            var r = new[]
            {
                t * a[0] * a[0] + c,        t * a[0] * a[1] + s * a[2], t * a[0] * a[2] - s * a[1],
                t * a[0] * a[1] - s * a[2], t * a[1] * a[1] + c,        t * a[1] * a[2] + s * a[0],
                t * a[0] * a[2] + s * a[1], t * a[1] * a[2] - s * a[0], t * a[2] * a[2] + c,
            };
            var rotated = MathTransform.Rotate(p, r);
            var data = r.Concat(new[] { p[0] - rotated[0], p[1] - rotated[1], p[2] - rotated[2], 1, 0, 0, 0 }).ToArray();
            return new MathTransform { ArrayData = data };
        }
    }

    public partial class MathPoint
    {
        internal double[] Data = new double[3];

        public object ArrayData
        {
            get => Data.ToArray();
            set => Data = ((Array)value).Cast<object>().Select(Convert.ToDouble).ToArray();
        }

        public object MultiplyTransform(object Transform) => new MathPoint { Data = ((MathTransform)Transform).Apply(Data, true) };
        public object AddVector(object VectorIn) => new MathPoint { Data = MathVector.Combine(Data, ((MathVector)VectorIn).Data, 1) };
        public object Subtract(object PointIn) => new MathVector { Data = MathVector.Combine(Data, ((MathPoint)PointIn).Data, -1) };
        public object ConvertToVector() => new MathVector { Data = Data.ToArray() };
    }

    public partial class MathVector
    {
        internal double[] Data = new double[3];

        public object ArrayData
        {
            get => Data.ToArray();
            set => Data = ((Array)value).Cast<object>().Select(Convert.ToDouble).ToArray();
        }

        internal static double[] Combine(double[] a, double[] b, double factor) => new[] { a[0] + factor * b[0], a[1] + factor * b[1], a[2] + factor * b[2] };

        public double GetLength() => Math.Sqrt(Dot(this));
        public double Dot(object VectorIn) { var b = ((MathVector)VectorIn).Data; return Data[0] * b[0] + Data[1] * b[1] + Data[2] * b[2]; }
        public object Add(object VectorIn) => new MathVector { Data = Combine(Data, ((MathVector)VectorIn).Data, 1) };
        public object Subtract(object VectorIn) => new MathVector { Data = Combine(Data, ((MathVector)VectorIn).Data, -1) };
        public object Scale(double Factor) => new MathVector { Data = Data.Select(v => v * Factor).ToArray() };
        public object ConvertToPoint() => new MathPoint { Data = Data.ToArray() };
        public object MultiplyTransform(object Transform) => new MathVector { Data = ((MathTransform)Transform).Apply(Data, false) };

        public object Cross(object VectorIn)
        {
            var b = ((MathVector)VectorIn).Data;
            return new MathVector { Data = new[] { Data[1] * b[2] - Data[2] * b[1], Data[2] * b[0] - Data[0] * b[2], Data[0] * b[1] - Data[1] * b[0] } };
        }

        /// <summary>The unit vector of the same direction (a zero vector stays zero).</summary>
        public object Normalise()
        {
            double length = GetLength();
            return Scale(length == 0 ? 0 : 1 / length);
        }
    }

    public partial class MathTransform
    {
        internal double[] Data = { 1, 0, 0, 0, 1, 0, 0, 0, 1, 0, 0, 0, 1, 0, 0, 0 };

        public object ArrayData
        {
            get => Data.ToArray();
            set => Data = ((Array)value).Cast<object>().Select(Convert.ToDouble).ToArray();
        }

        internal static double[] Rotate(double[] p, double[] r) =>
            new[] { p[0] * r[0] + p[1] * r[3] + p[2] * r[6], p[0] * r[1] + p[1] * r[4] + p[2] * r[7], p[0] * r[2] + p[1] * r[5] + p[2] * r[8] };

        internal double[] Apply(double[] p, bool translate)
        {
            var q = Rotate(p, Data).Select(v => v * Data[12]).ToArray();
            return translate ? MathVector.Combine(q, new[] { Data[9], Data[10], Data[11] }, 1) : q;
        }

        /// <summary>This transform followed by the other one.</summary>
        public object Multiply(object TransformIn)
        {
            var other = (MathTransform)TransformIn;
            var rows = Enumerable.Range(0, 3).SelectMany(i => other.Apply(new[] { Data[3 * i], Data[3 * i + 1], Data[3 * i + 2] }, false).Select(v => v / other.Data[12])).ToArray();
            var origin = other.Apply(new[] { Data[9], Data[10], Data[11] }, true);
            return new MathTransform { Data = rows.Concat(origin).Concat(new[] { Data[12] * other.Data[12], 0, 0, 0 }).ToArray() };
        }

        /// <summary>The transform that undoes this one (the rotation part is orthonormal).</summary>
        public object Inverse()
        {
            var r = Data;
            var transposed = new[] { r[0], r[3], r[6], r[1], r[4], r[7], r[2], r[5], r[8] };
            double scale = 1 / r[12];
            var origin = Rotate(new[] { -r[9], -r[10], -r[11] }, transposed).Select(v => v * scale).ToArray();
            return new MathTransform { Data = transposed.Concat(origin).Concat(new[] { scale, 0, 0, 0 }).ToArray() };
        }
    }
}

// Stand-in for the SolidWorks document services (SolidWorks.Interop.sldworks): selection, the
// feature manager, the document extension and sketching in the active part.
namespace SolidWorks.Interop.sldworks
{
    public delegate int DPartDocEvents_NewSelectionNotifyEventHandler();

    /// <summary>The selected objects of a document in order, each with its mark; indexes start at 1.</summary>
    public partial class SelectionMgr
    {
        readonly ModelDoc2 doc;
        internal readonly List<KeyValuePair<object, int>> Selected = new List<KeyValuePair<object, int>>();

        internal SelectionMgr(ModelDoc2 doc) { this.doc = doc; }

        internal bool Select(object item, bool append, int mark)
        {
            if (!append) Selected.Clear();
            Selected.Add(new KeyValuePair<object, int>(item, mark));
            doc.RaiseNewSelection();
            return true;
        }

        public int GetSelectedObjectCount() => Selected.Count;
        public int GetSelectedObjectCount2(int Mark) => Selected.Count(s => Mark == -1 || s.Value == Mark);
        public object GetSelectedObject5(int Index) => Index >= 1 && Index <= Selected.Count ? Selected[Index - 1].Key : null;
        public object GetSelectedObject6(int Index, int Mark) => Selected.Where(s => Mark == -1 || s.Value == Mark).Select(s => s.Key).ElementAtOrDefault(Index - 1);
        public int GetSelectedObjectType2(int Index) => GetSelectedObjectType3(Index, -1);
        public int GetSelectedObjectMark(int Index) => Index >= 1 && Index <= Selected.Count ? Selected[Index - 1].Value : 0;
        public object CreateSelectData() => new SelectData();
        public bool EnableContourSelection { get; set; }

        public int GetSelectedObjectType3(int Index, int Mark)
        {
            var item = GetSelectedObject6(Index, Mark);
            var feature = item as Feature;
            if (feature == null) return item is SketchSegment ? (int)swSelectType_e.swSelSKETCHSEGS : item is SketchPoint ? (int)swSelectType_e.swSelSKETCHPOINTS : (int)swSelectType_e.swSelNOTHING;
            switch (feature.TypeName)
            {
                case "RefPlane": return (int)swSelectType_e.swSelDATUMPLANES;
                case "ProfileFeature": return (int)swSelectType_e.swSelSKETCHES;
                case "Attribute": return (int)swSelectType_e.swSelATTRIBUTES;
                default: return (int)swSelectType_e.swSelBODYFEATURES;
            }
        }
    }

    public partial class SelectData
    {
        public int Mark { get; set; }
    }

    public partial class FeatureManager
    {
        readonly ModelDoc2 doc;
        internal FeatureManager(ModelDoc2 doc) { this.doc = doc; }

        public bool EnableFeatureTree { get; set; } = true;
        public bool EnableFeatureTreeWindow { get; set; } = true;

        public bool IsNameUsed(int Type, string Name) => doc.FindFeature(Name) != null;

        public object GetFeatures(bool TopLevelOnly) => (TopLevelOnly ? doc.Features : doc.AllFeatures()).Cast<object>().ToArray();

        /// <summary>
        /// Cuts by revolving the selected sketch (or, with none selected, the last one drawn): a
        /// "RevCut" feature that absorbs the sketch; null when there is no sketch to revolve.
        /// </summary>
        public Feature FeatureRevolveCut(double Angle, bool ReverseDir, double Angle2, int RevType, int Options, bool Merge, bool UseFeatScope)
        {
            var sketch = doc.Selection.Selected.Select(s => s.Key).OfType<Feature>().FirstOrDefault(f => f.TypeName == "ProfileFeature")
                ?? doc.Features.LastOrDefault(f => f.TypeName == "ProfileFeature");
            if (sketch == null || sketch.Owner != null) return null;
            doc.CloseSketch();
            var cut = doc.AddFeature(null, "RevCut", "Cut-Revolve", new RevolveFeatureData { Angle = Angle });
            doc.Features.Remove(sketch);
            cut.Children.Add(sketch.MoveTo(cut));
            doc.Selection.Selected.Clear();
            return cut;
        }
    }

    public partial class RevolveFeatureData
    {
        public double Angle { get; set; }
    }

    public partial class ModelDocExtension
    {
        readonly ModelDoc2 doc;
        internal readonly List<string> UndoRecords = new List<string>();

        internal ModelDocExtension(ModelDoc2 doc) { this.doc = doc; }

        /// <summary>Selects a feature by its name ("Name" or "Name@Owner"); false when there is none.</summary>
        public bool SelectByID2(string Name, string Type, double X, double Y, double Z, bool Append, int Mark, object Callout, int SelectOption)
        {
            var feature = doc.FindFeature(Name.Split('@')[0]);
            return feature != null && doc.Selection.Select(feature, Append, Mark);
        }

        public object GetLastFeatureAdded() => doc.LastFeatureAdded;

        public bool DeleteSelection2(int Options)
        {
            var features = doc.Selection.Selected.Select(s => s.Key).OfType<Feature>().ToList();
            foreach (var feature in features) (feature.Owner == null ? doc.Features : feature.Owner.Children).Remove(feature);
            doc.Selection.Selected.Clear();
            return features.Count > 0;
        }

        public bool StartRecordingUndoObject() => true;
        public bool FinishRecordingUndoObject(string Name) { UndoRecords.Add(Name); return true; }
        public bool FinishRecordingUndoObject2(string Name, bool Hidden) => FinishRecordingUndoObject(Name);
    }

    public partial class ModelView
    {
        public bool EnableGraphicsUpdate { get; set; } = true;
        public bool SuppressWaitCursorDuringRedraw { get; set; }
    }

    public partial class SketchSegment
    {
        internal Sketch Sketch;
        internal SketchPoint Start, End;
        internal int SegmentType;

        public bool ConstructionGeometry { get; set; }
        public new int GetType() => SegmentType;
        public object GetSketch() => Sketch;
        public object GetStartPoint2() => Start;
        public object GetEndPoint2() => End;
    }

    public partial class SketchLine : SketchSegment { }
}

// Stand-in for the SolidWorks API (SolidWorks.Interop.sldworks): the members the slot and
// undercut libraries (049 and the VEST985 libraries) call besides those of the other files.
namespace SolidWorks.Interop.sldworks
{
    public partial class ModelDoc2
    {
        internal readonly Dictionary<string, string> CustomProperties = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        public string CustomInfo2(string Configuration, string FieldName)
        {
            string value;
            return CustomProperties.TryGetValue(FieldName, out value) ? value : "";
        }

        public bool AddCustomInfo3(string Configuration, string FieldName, int FieldType, string FieldValue)
        {
            if (CustomProperties.ContainsKey(FieldName)) return false;
            CustomProperties[FieldName] = FieldValue ?? "";
            return true;
        }

        public bool DeleteCustomInfo2(string Configuration, string FieldName) => CustomProperties.Remove(FieldName);

        public bool ForceRebuild3(bool TopOnly) => true;
    }

    public partial class Feature
    {
        internal readonly List<Face2> Faces = new List<Face2>();

        /// <summary>
        /// The faces the feature made; null when it made none. A revolve cut opens on a face across its
        /// axis level with the profile's origin (its first point, the cavity's centre), facing away from
        /// the cut: the program draws the profile with the cut toward sketch -Y, so the face looks toward
        /// sketch +Y (an axis square to sketch Y, drawn in model coordinates from the mouth inward: toward
        /// the axis's start). The face follows the sketch when it moves.
        /// </summary>
        public object GetFaces()
        {
            var axis = RevolveAxis;
            if (axis != null)
            {
                var along = MathVector.Combine(axis.End.Position, axis.Start.Position, -1);
                double length = Math.Sqrt(along.Sum(v => v * v)), side = Math.Abs(along[1]) < 1e-9 * length ? -1 : Math.Sign(along[1]);
                if (Faces.Count == 0) Faces.Add(new Face { Owner = this });
                Faces[0].NormalData = axis.Sketch.SketchToModel.Apply(along.Select(v => v * side / length).ToArray(), false);
                var offset = MathVector.Combine(axis.Sketch.Points[0].Model, axis.Start.Model, -1);
                Faces[0].PointData = MathVector.Combine(axis.Start.Model, Faces[0].NormalData, offset.Zip(Faces[0].NormalData, (a, n) => a * n).Sum());
            }
            return Faces.Count == 0 ? null : Faces.Cast<object>().ToArray();
        }
    }

    public partial class Feature
    {
        internal double[] MaterialPropertyValues;

        /// <summary>The appearance: red, green, blue (0 to 1), ambient, diffuse, specular, shininess, transparency, emission.</summary>
        public bool SetMaterialPropertyValues2(object MaterialPropertyValues, int Config_opt, object Config_names)
        {
            this.MaterialPropertyValues = ((double[])MaterialPropertyValues).ToArray();
            return true;
        }

        public object GetMaterialPropertyValues2(int Config_opt, object Config_names) => MaterialPropertyValues;
    }

    /// <summary>A planar face of a feature: its unit normal and a point on it.</summary>
    public partial class Face2
    {
        internal Feature Owner;
        internal double[] NormalData = { 0, 0, 1 };
        internal double[] PointData = { 0, 0, 0 };

        public object Normal => NormalData.ToArray();
        public object GetFeature() => Owner;
    }
}

namespace SolidWorks.Interop.swconst
{
    public enum swCustomInfoType_e { swCustomInfoUnknown = 0, swCustomInfoText = 30, swCustomInfoNumber = 3 }
}

namespace SolidWorks.Interop.sldworks
{
    public interface IModelDoc2 { int GetType(); }

    /// <summary>Any selectable thing of a part: features, faces, planes.</summary>
    public abstract partial class Entity
    {
        internal abstract ModelDoc2 EntityDoc { get; }
        public bool Select2(bool Append, int Mark) => EntityDoc.Selection.Select(this, Append, Mark);
        public bool Select4(bool Append, SelectData Data) => EntityDoc.Selection.Select(this, Append, Data?.Mark ?? 0);
    }

    public partial class SldWorks
    {
        internal readonly HashSet<int> SelectionFilters = new HashSet<int>();
        internal readonly Dictionary<int, bool> PreferenceToggles = new Dictionary<int, bool>();
        internal readonly Dictionary<string, object> AddIns = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        internal readonly List<int> CommandsRun = new List<int>();
        internal bool ApplySelectionFilter, FailedFeaturesAllowed;

        public Frame Frame() => new Frame();

        public void SetSelectionFilter(int SelType, bool State) { if (State) SelectionFilters.Add(SelType); else SelectionFilters.Remove(SelType); }
        public void SetApplySelectionFilter(bool State) => ApplySelectionFilter = State;
        public bool GetUserPreferenceToggle(int UserPreferenceValue) { bool value; return PreferenceToggles.TryGetValue(UserPreferenceValue, out value) && value; }
        public void SetUserPreferenceToggle(int UserPreferenceValue, bool OnFlag) => PreferenceToggles[UserPreferenceValue] = OnFlag;
        public void AllowFailedFeatureCreation(bool YesNo) => FailedFeaturesAllowed = YesNo;
        /// <summary>The add-in object registered under the name; null when that add-in is not loaded.</summary>
        public object GetAddInObject(string Clsid) { object addIn; return AddIns.TryGetValue(Clsid, out addIn) ? addIn : null; }

        /// <summary>Runs a command by its number; 3113 flips the normal of the selected plane.</summary>
        public bool RunCommand(int CommandID, string NewTitle)
        {
            CommandsRun.Add(CommandID);
            var plane = (ActiveDoc as ModelDoc2)?.Selection.Selected.Select(s => s.Key).OfType<Feature>().Select(f => f.Specific).OfType<RefPlane>().FirstOrDefault();
            if (CommandID != 3113 || plane == null) return false;
            plane.Normal = plane.Normal.Select(v => -v).ToArray();
            return true;
        }
    }

    public partial class MathUtility
    {
        /// <summary>A transform from its three axes, translation and scale.</summary>
        public object ComposeTransform(object XVector, object YVector, object ZVector, object TranslationVector, double Scale) =>
            new MathTransform { Data = new[] { XVector, YVector, ZVector, TranslationVector }.SelectMany(v => ((MathVector)v).Data).Concat(new[] { Scale, 0, 0, 0 }).ToArray() };
    }

    /// <summary>The application's main window: a hidden window that dialogs are owned by.</summary>
    public partial class Frame
    {
        static System.Windows.Forms.Form window;

        public int GetHwnd() => (int)(window ?? (window = new System.Windows.Forms.Form { Text = "SolidWorks" })).Handle;
    }

    public partial class ModelDoc2 : IModelDoc2
    {
        internal readonly List<string> Constraints = new List<string>();
        internal bool AddToDB, DisplayWhenAdded = true;
        EquationMgr equations;

        public void GraphicsRedraw2() { }
        /// <summary>Leaves any sketch and returns to picking entities.</summary>
        public void SetPickMode() => CloseSketch();
        public bool EditSuppress2() => SetSuppressed(true);
        public bool EditUnsuppress2() => SetSuppressed(false);

        bool SetSuppressed(bool suppressed)
        {
            var features = SelectedObjects.OfType<Feature>().ToList();
            foreach (var feature in features) feature.Suppressed = suppressed;
            return features.Count > 0;
        }
        public object GetConfigurationNames() => new[] { "Default" };
        public void SetAddToDB(bool Setting) => AddToDB = Setting;
        public void SetDisplayWhenAdded(bool Setting) => DisplayWhenAdded = Setting;
        public void UnLock() { }
        public void ClearUndoList() => Extension.UndoRecords.Clear();
        public EquationMgr GetEquationMgr() => equations ?? (equations = new EquationMgr());

        Sketch ActiveSketch => (Sketch)GetActiveSketch2();
        IEnumerable<object> SelectedObjects => Selection.Selected.Select(s => s.Key);

        /// <summary>Opens the selected sketch for editing.</summary>
        public void EditSketch()
        {
            var sketch = SelectedObjects.OfType<Feature>().FirstOrDefault(f => f.TypeName == "ProfileFeature");
            if (sketch != null) activeSketch = sketch;
        }

        /// <summary>Hides the selected sketch or reference geometry.</summary>
        public void BlankSketch() { foreach (var f in SelectedObjects.OfType<Feature>()) f.Hidden = true; }
        public void BlankRefGeom() { foreach (var f in SelectedObjects.OfType<Feature>()) f.Hidden = true; }

        /// <summary>A plane parallel to the selected plane or face at the distance along its normal (D1).</summary>
        public object CreatePlaneAtOffset3(double Val, bool FlipDir, bool ThroughLines)
        {
            var basis = RefPlane.FromSelection(this);
            var normal = FlipDir ? basis.Normal.Select(v => -v).ToArray() : basis.Normal;
            var plane = new RefPlane { Origin = MathVector.Combine(basis.Origin, normal, Val), Normal = normal, Selections = SelectedObjects.ToArray() };
            plane.AddTo(this, Val);
            return plane;
        }

        /// <summary>A plane through the selected line at the angle (radians, D1) to the selected plane; it holds the line.</summary>
        public object CreatePlaneAtAngle3(double Val, bool FlipDir, bool PlaneAtAngle)
        {
            var basis = RefPlane.FromSelection(this);
            var line = SelectedObjects.OfType<SketchLine>().FirstOrDefault();
            var axis = line == null ? new double[] { 1, 0, 0 } : MathVector.Combine(line.End.Model, line.Start.Model, -1);
            var rotation = (MathTransform)new MathUtility().CreateTransformRotateAxis(new MathPoint { Data = basis.Origin }, new MathVector { Data = axis }, FlipDir ? -Val : Val);
            var plane = new RefPlane { Origin = line == null ? basis.Origin : line.Start.Model, Normal = rotation.Apply(basis.Normal, false), Selections = SelectedObjects.ToArray() };
            plane.AddTo(this, Val);
            return plane;
        }

        /// <summary>The sketch the sketch tools act on: the open one, else the selected one.</summary>
        Sketch ModifiedSketch => ActiveSketch ?? SelectedObjects.OfType<Feature>().Select(f => f.Specific).OfType<Sketch>().FirstOrDefault();

        /// <summary>
        /// The sketch tools move the sketch's coordinate system, its points keeping their sketch coordinates:
        /// a flip turns it half round its Y axis (1, X reversed) or its X axis (2, Y reversed).
        /// </summary>
        public void SketchModifyFlip(int Axis) => MoveSketchFrame(new MathUtility().CreateTransformRotateAxis(new MathPoint(), new MathVector { Data = new double[] { Axis == 1 ? 0 : 1, Axis == 1 ? 1 : 0, 0 } }, Math.PI));
        public bool SketchModifyTranslate(double StartX, double StartY, double EndX, double EndY) => MoveSketchFrame(new MathTransform { Data = new double[] { 1, 0, 0, 0, 1, 0, 0, 0, 1, EndX - StartX, EndY - StartY, 0, 1, 0, 0, 0 } });
        public bool SketchModifyRotate(double CenterX, double CenterY, double Angle) => MoveSketchFrame(new MathUtility().CreateTransformRotateAxis(new MathPoint { Data = new[] { CenterX, CenterY, 0 } }, new MathVector { Data = new double[] { 0, 0, 1 } }, Angle));

        bool MoveSketchFrame(object move)
        {
            var sketch = ModifiedSketch;
            sketch.SketchToModel = (MathTransform)((MathTransform)move).Multiply(sketch.SketchToModel);
            return true;
        }

        /// <summary>An arc of the open sketch from its centre, start and end point (Direction 1 counter-clockwise, -1 clockwise).</summary>
        public SketchSegment CreateArc2(double XC, double YC, double Zc, double Xp1, double Yp1, double Zp1, double Xp2, double Yp2, double Zp2, short Direction)
        {
            var sketch = ActiveSketch;
            if (sketch == null) return null;
            var arc = new SketchArc { Sketch = sketch, Center = sketch.AddPoint(XC, YC, Zc), Start = sketch.AddPoint(Xp1, Yp1, Zp1), End = sketch.AddPoint(Xp2, Yp2, Zp2), Direction = Direction, SegmentType = (int)swconst.swSketchSegments_e.swSketchARC };
            sketch.Segments.Add(arc);
            return arc;
        }

        /// <summary>Adds the named relation (e.g. "sgHORIZONTAL2D") to the selected sketch entities.</summary>
        public void SketchAddConstraints(string IdStr)
        {
            if (ActiveSketch == null) return;
            ActiveSketch.Relations.Add(new SketchRelation { Name = IdStr, Entities = SelectedObjects.ToArray() });
        }

        /// <summary>A dimension of the selection in the open sketch: a line's length, an arc's diameter, or the distance of two points.</summary>
        public DisplayDimension AddDimension2(double X, double Y, double Z) => AddSketchDimension(d => Math.Sqrt(d.Sum(v => v * v)));
        public DisplayDimension AddHorizontalDimension2(double X, double Y, double Z) => AddSketchDimension(d => Math.Abs(d[0]));
        public DisplayDimension AddVerticalDimension2(double X, double Y, double Z) => AddSketchDimension(d => Math.Abs(d[1]));

        DisplayDimension AddSketchDimension(Func<double[], double> measure)
        {
            var sketch = ActiveSketch;
            if (sketch == null) return null;
            var selected = SelectedObjects.ToList();
            var points = selected.OfType<SketchPoint>().ToList();
            var line = selected.OfType<SketchSegment>().FirstOrDefault();
            double value = 0;
            if (line is SketchArc) value = 2 * Math.Sqrt(MathVector.Combine(((SketchArc)line).Start.Position, ((SketchArc)line).Center.Position, -1).Sum(v => v * v));
            else if (line != null) value = measure(MathVector.Combine(line.End.Position, line.Start.Position, -1));
            else if (points.Count == 2) value = measure(MathVector.Combine(points[1].Position, points[0].Position, -1));
            return new DisplayDimension(sketch.Feature.AddDimension(value));
        }
    }

    public partial class PartDoc
    {
        public bool EditRebuild() => true;
        public object FeatureById(int FeatureId) => AllFeatures().FirstOrDefault(f => f.Id == FeatureId);
    }

    public partial class Feature : Entity
    {
        static int lastId;
        internal readonly int Id = ++lastId;
        internal readonly List<Dimension> Dimensions = new List<Dimension>();
        internal readonly List<Feature> Parents = new List<Feature>();
        internal bool Hidden;

        internal override ModelDoc2 EntityDoc => Doc;

        internal Dimension AddDimension(double value)
        {
            var dimension = new Dimension { Owner = this, Name = "D" + (Dimensions.Count + 1), SystemValue = value };
            Dimensions.Add(dimension);
            return dimension;
        }

        public object IsSuppressed2(int Config_opt, object Config_names) => new[] { Suppressed };
        /// <summary>The features this one was made from: the sketches it absorbed and the planes they lie on, and the entities it was built on.</summary>
        public object GetParents()
        {
            var sketches = Children.Where(f => f.TypeName == "ProfileFeature").ToList();
            var parents = sketches.Concat(sketches.Select(s => (((Sketch)s).Reference as RefPlane)?.Feature).Where(f => f != null)).Concat(Parents).Cast<object>().ToArray();
            return parents.Length == 0 ? null : parents;
        }
        public object GetChildren()
        {
            var children = Doc.AllFeatures().Where(f => f.Parents.Contains(this) || (TypeName == "ProfileFeature" && f == Owner)).Cast<object>().ToArray();
            return children.Length == 0 ? null : children;
        }
        public object GetSpecificFeature() => Specific;
        public object GetDefinition() => Specific is AdvancedHoleFeatureData ? Specific : Specific is RefPlane ? (object)new RefPlaneFeatureData { Selections = ((RefPlane)Specific).Selections } : TypeName == "RevCut" ? new RevolveFeatureData2 { Angle = (Specific as RevolveFeatureData)?.Angle ?? 2 * Math.PI, Feature = this } : null;
        public bool SetUIState(int StateType, bool Flag) { if (StateType == (int)swconst.swUIStates_e.swIsHiddenInFeatureMgr) Hidden = Flag; return true; }

        /// <summary>A dimension of the feature or of its sketches by its name ("D1" or "D1@Sketch1").</summary>
        public object Parameter(string Name)
        {
            var parts = Name.Split('@');
            return SelfAndDescendants().Where(f => parts.Length == 1 || string.Equals(f.Name, parts[1], StringComparison.OrdinalIgnoreCase))
                .SelectMany(f => f.Dimensions).FirstOrDefault(d => string.Equals(d.Name, parts[0], StringComparison.OrdinalIgnoreCase));
        }

        public object GetFirstDisplayDimension() => Dimensions.Count == 0 ? null : new DisplayDimension(Dimensions[0]);
        public object GetNextDisplayDimension(object DisplayDimIn)
        {
            int i = Dimensions.IndexOf(((DisplayDimension)DisplayDimIn).Dimension) + 1;
            return i > 0 && i < Dimensions.Count ? new DisplayDimension(Dimensions[i]) : null;
        }
    }

    /// <summary>The definition of a revolve cut: its angle and its axis, the line it is revolved about.</summary>
    public partial class RevolveFeatureData2
    {
        internal Feature Feature;
        public double Angle { get; set; }
        public bool AccessSelections(object TopDoc, object Component) => true;
        public void ReleaseSelectionAccess() { }
        /// <summary>10: the axis is a sketch line; 0 when the sketch has none.</summary>
        public int GetAxisType() => Axis == null ? 0 : 10;
        public object Axis => Feature.RevolveAxis;
    }

    /// <summary>An axis or edge of a feature; selecting one selects it in its feature's part.</summary>
    public partial class RefAxis : Entity
    {
        internal Feature Feature;
        internal override ModelDoc2 EntityDoc => Feature.Doc;
    }

    public partial class Edge : RefAxis { }

    public partial class Dimension
    {
        internal Feature Owner;
        /// <summary>The value in the part's internal unit (metre, radian).</summary>
        public double SystemValue { get; set; }

        public string Name { get; set; }
        public string FullName => Name + "@" + Owner.Name;
        public string GetNameForSelection() => FullName;
        public object GetSystemValue3(int WhichConfigurations, object Config_names) => new[] { SystemValue };
        public int SetSystemValue3(double NewValue, int WhichConfigurations, object Config_names) { SystemValue = NewValue; return 0; }
    }

    public partial class DisplayDimension
    {
        internal readonly Dimension Dimension;
        readonly Annotation annotation = new Annotation();
        internal DisplayDimension(Dimension dimension) { Dimension = dimension; }

        public object GetDimension() => Dimension;
        public object GetAnnotation() => annotation;
        public string GetNameForSelection() => Dimension.FullName;
    }

    public partial class Annotation
    {
        readonly TextFormat format = new TextFormat();
        public int GetTextFormatCount() => 1;
        public object GetTextFormat(int Index) => format;
        public bool SetTextFormat(int Index, bool UseDoc, object TextFormat) { if (!UseDoc) format.CopyFrom((TextFormat)TextFormat); return true; }
    }

    public partial class TextFormat
    {
        public double CharHeightInPts { get; set; } = 12;
        public bool Bold { get; set; }
        internal void CopyFrom(TextFormat other) { CharHeightInPts = other.CharHeightInPts; Bold = other.Bold; }
    }

    /// <summary>The equations of a part, such as "D1@Sketch1" = "D2@Sketch1" * 2, in order.</summary>
    public partial class EquationMgr
    {
        internal readonly List<string> Equations = new List<string>();

        public int GetCount() => Equations.Count;
        [System.Runtime.CompilerServices.IndexerName("Equation")]
        public string this[int Index] { get => Equations[Index]; set => Equations[Index] = value; }
        /// <summary>Inserts the equation at the index (-1 for the end); its index, or -1 when the text is no equation.</summary>
        public int Add2(int Index, string Equation, bool Solve)
        {
            if (!Equation.Contains("=")) return -1;
            if (Index < 0 || Index > Equations.Count) Index = Equations.Count;
            Equations.Insert(Index, Equation);
            return Index;
        }
    }

    public partial class Sketch
    {
        internal Feature Feature;
        internal object Reference;
        internal readonly List<SketchRelation> Relations = new List<SketchRelation>();
        /// <summary>Where the sketch lies: from sketch to model coordinates.</summary>
        internal MathTransform SketchToModel = new MathTransform();

        public static implicit operator Feature(Sketch sketch) => sketch.Feature;
        public static implicit operator Sketch(Feature feature) => feature?.Specific as Sketch;

        /// <summary>Lays the sketch on the plane: its origin at the plane's point, its Z axis along the normal.</summary>
        internal void PlaceOn(RefPlane plane)
        {
            var z = plane.Normal;
            var x = Math.Abs(z[0]) < 0.9 ? new double[] { 1, 0, 0 } : new double[] { 0, 1, 0 };
            double along = x[0] * z[0] + x[1] * z[1] + x[2] * z[2];
            x = MathVector.Combine(x, z, -along);
            double length = Math.Sqrt(x.Sum(v => v * v));
            x = x.Select(v => v / length).ToArray();
            var y = new[] { z[1] * x[2] - z[2] * x[1], z[2] * x[0] - z[0] * x[2], z[0] * x[1] - z[1] * x[0] };
            SketchToModel = new MathTransform { Data = x.Concat(y).Concat(z).Concat(plane.Origin).Concat(new double[] { 1, 0, 0, 0 }).ToArray() };
        }

        public string Name => Feature.Name;
        public bool Select2(bool Append, int Mark) => Feature.Select2(Append, Mark);
        public object GetSketchPoints() => GetSketchPoints2();
        public object ModelToSketchTransform => SketchToModel.Inverse();
        public SketchRelationManager RelationManager => new SketchRelationManager(this);
        /// <summary>The face or plane the sketch was made on; null for the default plane.</summary>
        public object GetReferenceEntity(ref int EntityType) => Reference;
        /// <summary>0 when no feature uses the sketch, else 1 (the feature that absorbed it).</summary>
        public int CheckFeatureUse(int FeatureType, ref int Count, ref int Status) { Count = Feature.Owner == null ? 0 : 1; return Count; }
    }

    public partial class SketchPoint
    {
        internal Sketch Sketch;
        internal double[] Position => new[] { X, Y, Z };
        internal double[] Model => Sketch.SketchToModel.Apply(Position, true);

        public object GetSketch() => Sketch;
        public bool Select2(bool Append, int Mark) => Sketch.Feature.Doc.Selection.Select(this, Append, Mark);
        public bool Select4(bool Append, SelectData Data) => Select2(Append, Data?.Mark ?? 0);
    }

    public partial class SketchSegment
    {
        public bool Select(bool Append) => Select4(Append, null);
        public bool Select2(bool Append, int Mark) => Sketch.Feature.Doc.Selection.Select(this, Append, Mark);
        public bool Select4(bool Append, SelectData Data) => Sketch.Feature.Doc.Selection.Select(this, Append, Data?.Mark ?? 0);
    }

    public partial class SketchArc : SketchSegment
    {
        internal SketchPoint Center;
        internal int Direction;
    }

    public partial class SketchRelation
    {
        internal string Name;
        internal int Type;
        internal object[] Entities;
    }

    public partial class SketchRelationManager
    {
        readonly Sketch sketch;
        internal SketchRelationManager(Sketch sketch) { this.sketch = sketch; }

        public SketchRelation AddRelation(object Entities, int RelationType)
        {
            var relation = new SketchRelation { Type = RelationType, Entities = ((Array)Entities).Cast<object>().ToArray() };
            sketch.Relations.Add(relation);
            // A point of this sketch made coincident with a point of another sketch moves onto it, whichever is listed first.
            var points = relation.Entities.OfType<SketchPoint>().OrderBy(p => p.Sketch == sketch).ToArray();
            if (RelationType == (int)swconst.swConstraintType_e.swConstraintType_COINCIDENT && points.Length == 2 && points[0].Sketch != sketch && points[1].Sketch == sketch)
            {
                var p = ((MathTransform)sketch.SketchToModel.Inverse()).Apply(points[0].Model, true);
                points[1].X = p[0]; points[1].Y = p[1]; points[1].Z = p[2];
            }
            // A line made parallel to a line of another sketch turns about its start onto that line's direction.
            var lines = relation.Entities.OfType<SketchSegment>().OrderBy(l => l.Sketch == sketch).ToArray();
            if (RelationType == (int)swconst.swConstraintType_e.swConstraintType_PARALLEL && lines.Length == 2 && lines[0].Sketch != sketch && lines[1].Sketch == sketch)
            {
                var along = ((MathTransform)sketch.SketchToModel.Inverse()).Apply(MathVector.Combine(lines[0].End.Model, lines[0].Start.Model, -1), false);
                var line = MathVector.Combine(lines[1].End.Position, lines[1].Start.Position, -1);
                double scale = Math.Sqrt(line.Sum(v => v * v) / along.Sum(v => v * v)) * (line.Zip(along, (a, b) => a * b).Sum() < 0 ? -1 : 1);
                lines[1].End.SetCoords(lines[1].Start.X + along[0] * scale, lines[1].Start.Y + along[1] * scale, lines[1].Start.Z + along[2] * scale);
            }
            return relation;
        }
    }

    /// <summary>A reference plane: a point on it and its unit normal; its feature has the offset or angle as D1.</summary>
    public partial class RefPlane : Entity
    {
        internal Feature Feature;
        internal double[] Origin = { 0, 0, 0 };
        internal double[] Normal = { 0, 0, 1 };
        internal object[] Selections = new object[0];

        internal override ModelDoc2 EntityDoc => Feature.Doc;

        /// <summary>The plane of the first selected plane or face, through the first selected point.</summary>
        internal static RefPlane FromSelection(ModelDoc2 doc)
        {
            var selected = doc.Selection.Selected.Select(s => s.Key).ToList();
            var plane = selected.OfType<Feature>().Select(f => f.Specific).OfType<RefPlane>().FirstOrDefault() ?? selected.OfType<RefPlane>().FirstOrDefault();
            var face = selected.OfType<Face2>().FirstOrDefault();
            var result = new RefPlane();
            if (plane != null) { result.Origin = plane.Origin; result.Normal = plane.Normal; }
            else if (face != null) { result.Origin = face.PointData; result.Normal = face.NormalData; }
            var point = selected.OfType<SketchPoint>().FirstOrDefault();
            if (point != null) result.Origin = point.Model;
            return result;
        }

        internal Feature AddTo(ModelDoc2 doc, double dimension)
        {
            Feature = doc.AddFeature(null, "RefPlane", "Plane", this);
            Feature.Parents.AddRange(Selections.OfType<Feature>().Concat(Selections.OfType<SketchSegment>().Select(l => l.Sketch.Feature)).Distinct());
            Feature.AddDimension(dimension);
            doc.Selection.Selected.Clear();
            return Feature;
        }

        public bool SetUIState(int StateType, bool Flag) => Feature.SetUIState(StateType, Flag);
        public object GetDefinition() => Feature.GetDefinition();
    }

    public partial class RefPlaneFeatureData
    {
        public object Selections { get; internal set; }
    }

    /// <summary>The older interface of a face; a face is both.</summary>
    public partial class Face : Face2 { }

    public partial class Face2 : Entity
    {
        internal override ModelDoc2 EntityDoc => Owner.Doc;

        public object GetSurface() => this;
        public object GetNextFace() => Owner.Faces.ElementAtOrDefault(Owner.Faces.IndexOf(this) + 1);
        /// <summary>The box of the face: it is taken as the point it holds (low and high corners alike).</summary>
        public object GetBox() => PointData.Concat(PointData).ToArray();
        /// <summary>The foot of the perpendicular from the point onto the face's plane.</summary>
        public object GetClosestPointOn(double X, double Y, double Z)
        {
            var offset = MathVector.Combine(new[] { X, Y, Z }, PointData, -1);
            double distance = offset[0] * NormalData[0] + offset[1] * NormalData[1] + offset[2] * NormalData[2];
            return MathVector.Combine(new[] { X, Y, Z }, NormalData, -distance);
        }
    }

    public partial class FeatureManager
    {
        /// <summary>A plane from the selection (a plane or face, or square to a line selected first, through a selected point).</summary>
        public object InsertRefPlane(int FirstConstraint, double FirstConstraintValue, int SecondConstraint, double SecondConstraintValue, int ThirdConstraint, double ThirdConstraintValue)
        {
            var plane = RefPlane.FromSelection(doc);
            plane.Selections = doc.Selection.Selected.Select(s => s.Key).ToArray();
            var line = plane.Selections.FirstOrDefault() as SketchSegment;
            if (line != null && FirstConstraint == (int)swRefPlaneReferenceConstraints_e.swRefPlaneReferenceConstraint_Perpendicular)
                plane.Normal = ((MathVector)new MathVector { Data = MathVector.Combine(line.End.Model, line.Start.Model, -1) }.Normalise()).Data;
            plane.AddTo(doc, FirstConstraintValue);
            return plane;
        }

        /// <summary>
        /// Cuts by extruding the open (or last) sketch blind to the depth: a "Cut" feature that
        /// absorbs the sketch and has the depth as D1; null when there is no sketch.
        /// </summary>
        public Feature FeatureCut(bool Sd, bool Flip, bool Dir, int T1, int T2, double D1, double D2, bool Dchk1, bool Dchk2, bool Ddir1, bool Ddir2, double Dang1, double Dang2, bool OffsetReverse1, bool OffsetReverse2, bool TranslateSurface1, bool TranslateSurface2, bool NormalCut, bool UseFeatScope, bool UseAutoSelect)
        {
            var sketch = (doc.GetActiveSketch2() as Sketch)?.Feature ?? doc.Features.LastOrDefault(f => f.TypeName == "ProfileFeature");
            if (sketch == null || sketch.Owner != null) return null;
            doc.CloseSketch();
            var cut = doc.AddFeature(null, "Cut", "Cut-Extrude", null);
            doc.Features.Remove(sketch);
            cut.Children.Add(sketch.MoveTo(cut));
            cut.AddDimension(D1);
            doc.Selection.Selected.Clear();
            return cut;
        }

        public FeatureStatistics FeatureStatistics => new FeatureStatistics { FeatureNames = doc.Features.Select(f => f.Name).ToArray() };
    }

    public partial class FeatureStatistics
    {
        public object FeatureNames { get; internal set; }
    }
}

namespace SolidWorks.Interop.swconst
{
    public enum swNameType_e { swFeatureName = 1 }
    public enum swUIStates_e { swIsHiddenInFeatureMgr = 1 }
    public enum swEndConditions_e { swEndCondBlind = 0, swEndCondThroughAll = 1 }
    public enum swAngleUnit_e { swDEGREES = 0, swRADIANS = 1 }
    public enum swLengthUnit_e { swMM = 0, swCM = 1, swMETER = 2, swINCHES = 3 }
    public enum swConstraintType_e
    {
        swConstraintType_HORIZONTAL = 4, swConstraintType_VERTICAL = 5, swConstraintType_TANGENT = 6, swConstraintType_PARALLEL = 7,
        swConstraintType_PERPENDICULAR = 8, swConstraintType_COINCIDENT = 9, swConstraintType_SAMELENGTH = 12, swConstraintType_SYMMETRIC = 16,
        swConstraintType_COLINEAR = 11, swConstraintType_FIXED = 2
    }
}

// Stand-in for the SolidWorks API constants (SolidWorks.Interop.swconst): only the enums and
// values the project uses; the numbers are the stand-in's own.
namespace SolidWorks.Interop.swconst
{
    public enum swDocumentTypes_e { swDocNONE = 0, swDocPART = 1, swDocASSEMBLY = 2, swDocDRAWING = 3 }
    public enum swAttributeCreateOptions_e { swAttributeCreateOptions_Default = 0, swAttributeCreateOptions_UpdateInstances = 1 }
    public enum swInConfigurationOpts_e { swConfigPropertySuppressFeatures = 0, swThisConfiguration = 1, swAllConfiguration = 2, swSpecifyConfiguration = 3, swInThisConfiguration = 1 }
    public enum swParamType_e { swParamTypeDefault = 0, swParamTypeInteger = 1, swParamTypeDouble = 2, swParamTypeString = 3 }
    public enum swParamOption_e { swParamOptionNone = 0 }
    public enum swSelectType_e { swSelNOTHING = 0, swSelEDGES = 1, swSelFACES = 2, swSelDATUMPLANES = 4, swSelSKETCHES = 9, swSelSKETCHSEGS = 10, swSelSKETCHPOINTS = 11, swSelBODYFEATURES = 22, swSelATTRIBUTES = 23 }
    public enum swSketchSegments_e { swSketchLINE = 0, swSketchARC = 1, swSketchTEXT = 4, swSketchELLIPSE = 5 }
}
