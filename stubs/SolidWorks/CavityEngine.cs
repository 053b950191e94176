// Stand-in for the SolidWorks API (SolidWorks.Interop.sldworks): the members the cavity engine of
// 001 calls besides those of the other files: ids and persistent references, relations, rays,
// hole-wizard (advanced hole) features, reordering, texts, edges and bodies.
using System;
using System.Collections.Generic;
using System.Linq;
using SolidWorks.Interop.swconst;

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
