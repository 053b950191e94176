// Stand-in for the SolidWorks API (SolidWorks.Interop.sldworks): the members the slot and
// undercut libraries (049 and the VEST985 libraries) call besides those of the other files.
using System;
using System.Collections.Generic;
using System.Linq;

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
        /// The faces the feature made; null when it made none. A revolve cut opens on a face
        /// across its axis (its sketch's construction line) at the axis start, facing away from
        /// the cut; the face follows the sketch when it moves.
        /// </summary>
        public object GetFaces()
        {
            var axis = TypeName == "RevCut" ? Children.Select(f => f.Specific).OfType<Sketch>().SelectMany(k => k.Segments).FirstOrDefault(g => g.ConstructionGeometry) : null;
            if (axis != null)
            {
                var outward = MathVector.Combine(axis.Start.Model, axis.End.Model, -1);
                double length = Math.Sqrt(outward.Sum(v => v * v));
                if (Faces.Count == 0) Faces.Add(new Face { Owner = this });
                Faces[0].PointData = axis.Start.Model;
                Faces[0].NormalData = outward.Select(v => v / length).ToArray();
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

        public void SketchModifyFlip(int Axis) { foreach (var p in ModifiedSketch.Points) { if (Axis == 0) p.Y = -p.Y; else p.X = -p.X; } }
        public bool SketchModifyTranslate(double StartX, double StartY, double EndX, double EndY)
        {
            foreach (var p in ModifiedSketch.Points) { p.X += EndX - StartX; p.Y += EndY - StartY; }
            return true;
        }
        public bool SketchModifyRotate(double CenterX, double CenterY, double Angle)
        {
            double c = Math.Cos(Angle), s = Math.Sin(Angle);
            foreach (var p in ModifiedSketch.Points)
            {
                double x = p.X - CenterX, y = p.Y - CenterY;
                p.X = CenterX + x * c - y * s; p.Y = CenterY + x * s + y * c;
            }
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

    /// <summary>The definition of a revolve cut: its angle and its axis, the first construction line of its sketch.</summary>
    public partial class RevolveFeatureData2
    {
        internal Feature Feature;
        public double Angle { get; set; }
        public bool AccessSelections(object TopDoc, object Component) => true;
        public void ReleaseSelectionAccess() { }
        /// <summary>10: the axis is a sketch line; 0 when the sketch has none.</summary>
        public int GetAxisType() => Axis == null ? 0 : 10;
        public object Axis => Feature.Children.Select(f => f.Specific).OfType<Sketch>().SelectMany(k => k.Segments).FirstOrDefault(g => g.ConstructionGeometry);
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
            // A point made coincident with a point of another sketch moves onto it.
            var points = relation.Entities.OfType<SketchPoint>().ToArray();
            if (RelationType == (int)swconst.swConstraintType_e.swConstraintType_COINCIDENT && points.Length == 2 && points[0].Sketch != points[1].Sketch && points[1].Sketch == sketch)
            {
                var p = ((MathTransform)sketch.SketchToModel.Inverse()).Apply(points[0].Model, true);
                points[1].X = p[0]; points[1].Y = p[1]; points[1].Z = p[2];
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
        /// <summary>A plane from the selection (a plane or face, through a selected point).</summary>
        public object InsertRefPlane(int FirstConstraint, double FirstConstraintValue, int SecondConstraint, double SecondConstraintValue, int ThirdConstraint, double ThirdConstraintValue)
        {
            var plane = RefPlane.FromSelection(doc);
            plane.Selections = doc.Selection.Selected.Select(s => s.Key).ToArray();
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
