// Stand-in for AutoCAD .NET API members the core cycle (030 with 002, 035, 063, connections, objects
// manager) uses: geometry helpers, intersections (curves taken as fine chords), more entities
// (arc, ellipse, 2D polyline), draw order, deep cloning, database variables, text alignment in the
// stand-in's plain font, dynamic-block members (the stand-in has no dynamic blocks), and editor
// selections over the database. Not Autodesk's code.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.Geometry
{
    public partial struct Point2d
    {
        public static Point2d Origin => new Point2d(0, 0);
        public bool IsEqualTo(Point2d p) => GetDistanceTo(p) <= Tolerance.EqualPoint;
        public static bool operator ==(Point2d a, Point2d b) => a.X == b.X && a.Y == b.Y;
        public static bool operator !=(Point2d a, Point2d b) => !(a == b);
        public override bool Equals(object o) => o is Point2d p && p == this;
        public override int GetHashCode() => X.GetHashCode() ^ (Y.GetHashCode() * 31);
    }

    public partial struct Point3d
    {
        public static Point3d operator /(Point3d p, double d) => new Point3d(p.X / d, p.Y / d, p.Z / d);
        public static Point3d operator *(Point3d p, double d) => new Point3d(p.X * d, p.Y * d, p.Z * d);
        public static Vector3d operator -(Point3d a, Point3d b) => b.GetVectorTo(a);
    }

    public partial struct Vector3d
    {
        public Vector3d Negate() => -this;
        public bool IsParallelTo(Vector3d v) => IsParallelTo(v, null);
        public bool IsParallelTo(Vector3d v, Tolerance tolerance) =>
            Length > 0 && v.Length > 0 && GetNormal().CrossProduct(v.GetNormal()).Length <= 1e-9;
        public bool IsCodirectionalTo(Vector3d v) => IsParallelTo(v) && DotProduct(v) > 0;
        public static bool operator ==(Vector3d a, Vector3d b) => a.X == b.X && a.Y == b.Y && a.Z == b.Z;
        public static bool operator !=(Vector3d a, Vector3d b) => !(a == b);
        public override bool Equals(object o) => o is Vector3d v && v == this;
        public override int GetHashCode() => X.GetHashCode() ^ (Y.GetHashCode() * 31) ^ (Z.GetHashCode() * 17);
    }

    public partial struct Scale3d
    {
        [System.Runtime.CompilerServices.IndexerName("Coordinate")]
        public double this[int index] => index == 0 ? X : index == 1 ? Y : Z;
        public static bool operator ==(Scale3d a, Scale3d b) => a.X == b.X && a.Y == b.Y && a.Z == b.Z;
        public static bool operator !=(Scale3d a, Scale3d b) => !(a == b);
        public override bool Equals(object o) => o is Scale3d s && s == this;
        public override int GetHashCode() => X.GetHashCode() ^ (Y.GetHashCode() * 31);
    }

    public partial struct Matrix3d
    {
        public static bool operator ==(Matrix3d a, Matrix3d b) { for (int r = 0; r < 4; r++) for (int c = 0; c < 4; c++) if (a[r, c] != b[r, c]) return false; return true; }
        public static bool operator !=(Matrix3d a, Matrix3d b) => !(a == b);
        public override bool Equals(object o) => o is Matrix3d x && x == this;
        public override int GetHashCode() => this[0, 3].GetHashCode() ^ this[1, 3].GetHashCode();
        /// <summary>The plane's X axis is the world X (or Y for a normal along X) made
        /// perpendicular to the normal.</summary>
        public static Matrix3d PlaneToWorld(Vector3d normal)
        {
            var z = normal.GetNormal();
            var x = (Math.Abs(z.X) < 1.0 / 64 && Math.Abs(z.Y) < 1.0 / 64 ? Vector3d.YAxis.CrossProduct(z) : Vector3d.ZAxis.CrossProduct(z)).GetNormal();
            var y = z.CrossProduct(x);
            return new Matrix3d(new double[] { x.X, y.X, z.X, 0, x.Y, y.Y, z.Y, 0, x.Z, y.Z, z.Z, 0, 0, 0, 0, 1 });
        }
    }


    public partial class LineSegment3d : Curve3d
    {
        public Point3d StartPoint { get; }
        public Point3d EndPoint { get; }
        public LineSegment3d(Point3d start, Point3d end) { StartPoint = start; EndPoint = end; }
        public double Length => StartPoint.DistanceTo(EndPoint);
        public Point3d MidPoint => new Point3d((StartPoint.X + EndPoint.X) / 2, (StartPoint.Y + EndPoint.Y) / 2, (StartPoint.Z + EndPoint.Z) / 2);
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum Intersect { OnBothOperands = 0, ExtendThis = 1, ExtendArgument = 2, ExtendBoth = 3, ExtendNone = OnBothOperands }

    public partial struct Extents3d
    {
        public static bool operator ==(Extents3d a, Extents3d b) => a.MinPoint == b.MinPoint && a.MaxPoint == b.MaxPoint;
        public static bool operator !=(Extents3d a, Extents3d b) => !(a == b);
        public override bool Equals(object o) => o is Extents3d e && e == this;
        public override int GetHashCode() => MinPoint.GetHashCode() ^ MaxPoint.GetHashCode();
    }

    public partial class ResultBuffer
    {
        /// <summary>Equal when both hold the same type codes and values.</summary>
        public static bool operator ==(ResultBuffer a, ResultBuffer b) =>
            ReferenceEquals(a, b) || (!(a is null) && !(b is null) && Encode(a.AsArray()) == Encode(b.AsArray()));
        public static bool operator !=(ResultBuffer a, ResultBuffer b) => !(a == b);
        public override bool Equals(object o) => o is ResultBuffer r && r == this;
        public override int GetHashCode() => Encode(AsArray()).GetHashCode();
    }

    public partial struct ObjectId
    {
        public DBObject GetObject(OpenMode mode, bool openErased) =>
            (Database?.TransactionManager.TopTransaction ?? throw new Runtime.Exception(Runtime.ErrorStatus.NoActiveTransactions)).GetObject(this, mode, openErased);
        public DBObject GetObject(OpenMode mode, bool openErased, bool forceOpenOnLockedLayer) => GetObject(mode, openErased);
        /// <summary>The runtime class of the object, with its DXF name.</summary>
        public RXClassInfo ObjectClass => new RXClassInfo(Target?.GetType());
    }

    public sealed class RXClassInfo
    {
        private readonly Type type;
        internal RXClassInfo(Type type) { this.type = type; }
        public string Name => "AcDb" + type?.Name;
        public string DxfName => type == null ? "" : EditorInput.Editor.DxfName(type);
    }

    public partial class IdMapping
    {
        public void Add(IdPair pair) => Pairs[pair.Key] = pair;
        public bool Contains(ObjectId key) => Pairs.ContainsKey(key);
        public IdPair Lookup(ObjectId key) => this[key];
    }

    public partial class Database
    {
        private ObjectId clayer;
        /// <summary>The current layer; "0" until one is set.</summary>
        public ObjectId Clayer
        {
            get => clayer.IsNull || clayer.IsErased ? Get<LayerTable>(LayerTableId)["0"] : clayer;
            set => clayer = value;
        }
        public ObjectId CurrentSpaceId => ModelSpaceRecord.ObjectId;
        public Colors.Color Cecolor { get; set; } = Colors.Color.FromColorIndex(Colors.ColorMethod.ByLayer, 256);
        public int Pdmode { get; set; }
        public double Pdsize { get; set; }
        public double Userr1 { get; set; }
        public double Textsize { get; set; } = 2.5;
        public ObjectId Textstyle => Get<TextStyleTable>(TextStyleTableId)["Standard"];

        /// <summary>Copies the objects (with what they own) into the owner block of this database.</summary>
        public void DeepCloneObjects(ObjectIdCollection identifiers, ObjectId id, IdMapping mapping, bool deferXlation)
        {
            var owner = Get<BlockTableRecord>(id);
            foreach (ObjectId src in identifiers)
            {
                if (mapping.Pairs.ContainsKey(src)) continue; // cloned already with this mapping
                var cloner = new Cloner(src.Database, this, mapping, DuplicateRecordCloning.Ignore);
                owner.Modifying();
                owner.EntityIds.Add(cloner.CloneOwned(src, id, true));
            }
        }
    }

    public partial class BlockTableRecord
    {
        private ObjectId drawOrder;
        /// <summary>The block's draw order table, made on first use.</summary>
        public ObjectId DrawOrderTableId
        {
            get
            {
                if (drawOrder.IsNull || drawOrder.Target == null) drawOrder = Database.AddObject(new DrawOrderTable(), ObjectId);
                return drawOrder;
            }
        }
    }

    /// <summary>The drawing order of a block's entities (the order of its entity list).</summary>
    public class DrawOrderTable : DBObject
    {
        private BlockTableRecord Block => OwnerId.Target as BlockTableRecord;
        public void MoveToTop(ObjectIdCollection objectIds)
        {
            var b = Block; b.Modifying();
            foreach (ObjectId id in objectIds) if (b.EntityIds.Remove(id)) b.EntityIds.Add(id);
        }
        public void MoveToBottom(ObjectIdCollection objectIds)
        {
            var b = Block; b.Modifying();
            foreach (ObjectId id in objectIds.Cast<ObjectId>().Reverse()) if (b.EntityIds.Remove(id)) b.EntityIds.Insert(0, id);
        }
    }

    public abstract partial class DBObject
    {
        public override ObjectId Id => ObjectId;
    }

    public partial struct Handle
    {
        public static bool operator ==(Handle a, Handle b) => a.Value == b.Value;
        public static bool operator !=(Handle a, Handle b) => a.Value != b.Value;
        public override bool Equals(object o) => o is Handle h && h == this;
        public override int GetHashCode() => Value.GetHashCode();
    }

    public partial class ObjectIdCollection
    {
        public void CopyTo(ObjectId[] array, int index) { foreach (ObjectId id in this) array[index++] = id; }
    }

    public partial class TextStyleTableRecord
    {
        private string font = "";
        private double size;
        public GraphicsInterface.FontDescriptor Font { get => new GraphicsInterface.FontDescriptor(font, false, false, 0, 0); set { Modifying(); font = value.TypeFace; } }
        public string FileName { get => font; set { Modifying(); font = value; } }
        public double TextSize { get => size; set { Modifying(); size = value; } }
        internal override FieldWriter WriteFields() { var w = base.WriteFields(); w.Add("Font", font); w.Add("Size", size); return w; }
        internal override void ReadFields(FieldReader r) { base.ReadFields(r); font = r.Str("Font", ""); size = r.Dbl("Size"); }
    }

    public abstract partial class Entity
    {
        private string linetype = "ByLayer", plotStyle = "ByLayer";
        private double linetypeScale = 1;
        private LineWeight lineWeight = LineWeight.ByLayer;
        public string Linetype { get => linetype; set { Modifying(); linetype = value; } }
        public double LinetypeScale { get => linetypeScale; set { Modifying(); linetypeScale = value; } }
        public LineWeight LineWeight { get => lineWeight; set { Modifying(); lineWeight = value; } }
        public string PlotStyleName { get => plotStyle; set { Modifying(); plotStyle = value; } }
        /// <summary>The name of the block that owns the entity.</summary>
        public string BlockName => (OwnerId.Target as BlockTableRecord)?.Name ?? "";
        public void Highlight() { }
        public void Unhighlight() { }

        /// <summary>Takes the drawing's current layer and colour.</summary>
        public void SetDatabaseDefaults() => SetDatabaseDefaults(Application.DocumentManager.MdiActiveDocument?.Database);
        public void SetDatabaseDefaults(Database db)
        {
            if (db == null) return;
            Layer = ((LayerTableRecord)db.Clayer.Target).Name;
            Color = db.Cecolor;
        }

        /// <summary>The entity as straight segments (curves as fine chords), in its own coordinates.</summary>
        internal virtual IEnumerable<LineSegment3d> Segments() => Enumerable.Empty<LineSegment3d>();

        internal static IEnumerable<LineSegment3d> Chain(IList<Point3d> pts, bool closed)
        {
            for (int i = 0; i + 1 < pts.Count; i++) yield return new LineSegment3d(pts[i], pts[i + 1]);
            if (closed && pts.Count > 2) yield return new LineSegment3d(pts[pts.Count - 1], pts[0]);
        }

        internal static List<Point3d> ArcPoints(Point3d center, double radius, double start, double end, int steps = 64)
        {
            while (end <= start) end += 2 * Math.PI;
            return Enumerable.Range(0, steps + 1).Select(i => start + (end - start) * i / steps)
                .Select(a => new Point3d(center.X + radius * Math.Cos(a), center.Y + radius * Math.Sin(a), center.Z)).ToList();
        }

        /// <summary>Intersections in the XY plane of the two entities' segments (lines extended
        /// as the mode says).</summary>
        public void IntersectWith(Entity entityPointer, Intersect intersectType, Point3dCollection points, IntPtr thisGraphicSystemMarker, IntPtr otherGraphicSystemMarker)
        {
            bool extendThis = intersectType == Intersect.ExtendThis || intersectType == Intersect.ExtendBoth;
            bool extendOther = intersectType == Intersect.ExtendArgument || intersectType == Intersect.ExtendBoth;
            foreach (var a in Segments())
                foreach (var b in entityPointer.Segments())
                {
                    double d1x = a.EndPoint.X - a.StartPoint.X, d1y = a.EndPoint.Y - a.StartPoint.Y;
                    double d2x = b.EndPoint.X - b.StartPoint.X, d2y = b.EndPoint.Y - b.StartPoint.Y;
                    double den = d1x * d2y - d1y * d2x;
                    if (Math.Abs(den) < 1e-12) continue;
                    double ex = b.StartPoint.X - a.StartPoint.X, ey = b.StartPoint.Y - a.StartPoint.Y;
                    double t = (ex * d2y - ey * d2x) / den, u = (ex * d1y - ey * d1x) / den;
                    const double eps = 1e-9;
                    if (!extendThis && (t < -eps || t > 1 + eps)) continue;
                    if (!extendOther && (u < -eps || u > 1 + eps)) continue;
                    var p = new Point3d(a.StartPoint.X + t * d1x, a.StartPoint.Y + t * d1y, a.StartPoint.Z);
                    if (!points.Cast<Point3d>().Any(q => q.DistanceTo(p) < 1e-9)) points.Add(p);
                }
        }

        internal static Point3d Closest(IEnumerable<LineSegment3d> segments, Point3d p)
        {
            Point3d best = p; double bestD = double.MaxValue;
            foreach (var s in segments)
            {
                var d = s.StartPoint.GetVectorTo(s.EndPoint);
                double len2 = d.DotProduct(d);
                double t = len2 == 0 ? 0 : Math.Max(0, Math.Min(1, s.StartPoint.GetVectorTo(p).DotProduct(d) / len2));
                var q = s.StartPoint + d * t;
                if (q.DistanceTo(p) < bestD) { bestD = q.DistanceTo(p); best = q; }
            }
            return best;
        }
    }

    public partial class Line
    {
        internal override IEnumerable<LineSegment3d> Segments() { yield return new LineSegment3d(StartPoint, EndPoint); }
        public Point3d GetClosestPointTo(Point3d givenPoint, bool extend)
        {
            if (!extend) return Closest(Segments(), givenPoint);
            var d = StartPoint.GetVectorTo(EndPoint);
            double len2 = d.DotProduct(d);
            return len2 == 0 ? StartPoint : StartPoint + d * (StartPoint.GetVectorTo(givenPoint).DotProduct(d) / len2);
        }
        public Point3d GetPointAtDist(double value) => StartPoint + StartPoint.GetVectorTo(EndPoint).GetNormal() * value;
        public Vector3d Delta => StartPoint.GetVectorTo(EndPoint);
        public double Angle { get { var a = Math.Atan2(EndPoint.Y - StartPoint.Y, EndPoint.X - StartPoint.X); return a < 0 ? a + 2 * Math.PI : a; } }
    }

    public partial class Circle
    {
        internal override IEnumerable<LineSegment3d> Segments() => Chain(ArcPoints(Center, Radius, 0, 2 * Math.PI), false);
    }

    public partial class Polyline
    {
        internal override IEnumerable<LineSegment3d> Segments()
        {
            int n = closed ? points.Count : points.Count - 1;
            for (int i = 0; i < n; i++)
            {
                var a = GetPoint3dAt(i); var b = GetPoint3dAt((i + 1) % points.Count);
                if (bulges[i] == 0) { yield return new LineSegment3d(a, b); continue; }
                foreach (var s in Chain(ArcOf(a, b, bulges[i]), false)) yield return s;
            }
        }

        /// <summary>The points of a bulged segment from a to b.</summary>
        private static List<Point3d> ArcOf(Point3d a, Point3d b, double bulge)
        {
            double angle = 4 * Math.Atan(bulge), chord = a.DistanceTo(b), r = chord / (2 * Math.Sin(Math.Abs(angle) / 2));
            var mid = new Point3d((a.X + b.X) / 2, (a.Y + b.Y) / 2, a.Z);
            var dir = a.GetVectorTo(b).GetNormal();
            var normal = new Vector3d(-dir.Y, dir.X, 0);
            double h = r * Math.Cos(Math.Abs(angle) / 2) * Math.Sign(bulge) * (Math.Abs(angle) > Math.PI ? -1 : 1);
            var c = mid + normal * h;
            double sa = Math.Atan2(a.Y - c.Y, a.X - c.X);
            var pts = Enumerable.Range(0, 17).Select(i => sa + angle * i / 16).Select(t => new Point3d(c.X + r * Math.Cos(t), c.Y + r * Math.Sin(t), a.Z)).ToList();
            pts[pts.Count - 1] = b;
            return pts;
        }

        public Point3d GetClosestPointTo(Point3d givenPoint, bool extend) => Closest(Segments(), givenPoint);
        public LineSegment3d GetLineSegmentAt(int index) => new LineSegment3d(GetPoint3dAt(index), GetPoint3dAt((index + 1) % points.Count));
        public Point3d GetPointAtDist(double value)
        {
            foreach (var s in Segments())
            {
                if (value <= s.Length) return s.StartPoint + s.StartPoint.GetVectorTo(s.EndPoint).GetNormal() * value;
                value -= s.Length;
            }
            return EndPoint;
        }
    }

    public partial class BlockReference
    {
        /// <summary>The stand-in has no dynamic blocks: the definition is the block itself.</summary>
        public bool IsDynamicBlock => false;
        public ObjectId DynamicBlockTableRecord => BlockTableRecord;
        public DynamicBlockReferencePropertyCollection DynamicBlockReferencePropertyCollection { get; } = new DynamicBlockReferencePropertyCollection();
        internal override IEnumerable<LineSegment3d> Segments()
        {
            if (!(BlockTableRecord.Target is BlockTableRecord btr)) yield break;
            var t = BlockTransform;
            foreach (var id in btr.Live)
                if (id.Target is Entity e && !(e is AttributeDefinition))
                    foreach (var s in e.Segments()) yield return new LineSegment3d(s.StartPoint.TransformBy(t), s.EndPoint.TransformBy(t));
        }
    }

    public class DynamicBlockReferenceProperty
    {
        public string PropertyName { get; internal set; } = "";
        public object Value { get; set; }
        public bool ReadOnly { get; internal set; }
        public object[] GetAllowedValues() => new object[0];
    }

    public class DynamicBlockReferencePropertyCollection : IEnumerable
    {
        private readonly List<DynamicBlockReferenceProperty> items = new List<DynamicBlockReferenceProperty>();
        public int Count => items.Count;
        public DynamicBlockReferenceProperty this[int index] => items[index];
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    public enum TextHorizontalMode { TextLeft = 0, TextCenter = 1, TextRight = 2, TextAlign = 3, TextMid = 4, TextFit = 5 }
    public enum TextVerticalMode { TextBase = 0, TextBottom = 1, TextVerticalMid = 2, TextTop = 3 }

    public partial class DBText
    {
        private ObjectId textStyle;
        private double oblique;
        public ObjectId TextStyleId { get => textStyle.IsNull && Database != null ? Database.Textstyle : textStyle; set { Modifying(); textStyle = value; } }
        public string TextStyleName => (TextStyleId.Target as TextStyleTableRecord)?.Name ?? "Standard";
        public double Oblique { get => oblique; set { Modifying(); oblique = value; } }

        public TextHorizontalMode HorizontalMode
        {
            get { int j = (int)Justify; return j >= 10 ? (TextHorizontalMode)(j - 10) : (TextHorizontalMode)((j - 1) % 3); }
            set { Justify = Make(value, VerticalMode); }
        }
        public TextVerticalMode VerticalMode
        {
            get { int j = (int)Justify; return j >= 10 ? TextVerticalMode.TextBase : (TextVerticalMode)(3 - (j - 1) / 3); }
            set { Justify = Make(HorizontalMode, value); }
        }
        private static AttachmentPoint Make(TextHorizontalMode h, TextVerticalMode v)
        {
            int col = h == TextHorizontalMode.TextRight ? 2 : h == TextHorizontalMode.TextLeft ? 0 : 1;
            return v == TextVerticalMode.TextBase ? (AttachmentPoint)(10 + col) : (AttachmentPoint)((3 - (int)v) * 3 + col + 1);
        }

        /// <summary>For a justification other than base-left, places Position so that the text box
        /// (the stand-in's plain font) has its justification point at AlignmentPoint.</summary>
        public void AdjustAlignment(Database alignmentDatabase)
        {
            if (Justify == AttachmentPoint.BaseLeft) return;
            double w = Math.Max(TextString.Length, 1) * Height * WidthFactor;
            int j = (int)Justify;
            int col = j >= 10 ? j - 10 : (j - 1) % 3;
            double fx = col * 0.5, fy = j >= 10 ? 0 : j <= 3 ? 1 : j <= 6 ? 0.5 : 0;
            var dir = new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0);
            var up = new Vector3d(-Math.Sin(Rotation), Math.Cos(Rotation), 0);
            Position = AlignmentPoint - dir * (w * fx) - up * (Height * fy);
        }
    }

    public partial class AttributeDefinition
    {
        private bool preset, lockPosition;
        public bool Preset { get => preset; set { Modifying(); preset = value; } }
        public bool LockPositionInBlock { get => lockPosition; set { Modifying(); lockPosition = value; } }
    }

    public partial class AttributeReference
    {
        private bool isMText;
        private MText mtext;
        /// <summary>A multiline attribute keeps its text in an MText; UpdateMTextAttribute writes
        /// that text back to the attribute.</summary>
        public bool IsMTextAttribute { get => isMText; set { Modifying(); isMText = value; } }
        public MText MTextAttribute
        {
            get => mtext ?? (mtext = new MText { Location = Position, TextHeight = Height, Rotation = Rotation, Contents = TextString });
            set { mtext = value; if (value != null) TextString = value.Contents; }
        }
        public void UpdateMTextAttribute() { if (mtext != null) TextString = mtext.Contents; }
    }

    public partial class MText
    {
        private AttachmentPoint attachment = AttachmentPoint.TopLeft;
        public AttachmentPoint Attachment { get => attachment; set { Modifying(); attachment = value; } }
        /// <summary>The four corners of the text box.</summary>
        public Point3dCollection GetBoundingPoints()
        {
            var e = ExtentsIn(Matrix3d.Identity).Value;
            return new Point3dCollection(new[] { new Point3d(e.MinPoint.X, e.MaxPoint.Y, 0), new Point3d(e.MaxPoint.X, e.MaxPoint.Y, 0), new Point3d(e.MinPoint.X, e.MinPoint.Y, 0), new Point3d(e.MaxPoint.X, e.MinPoint.Y, 0) });
        }
    }

    public partial class LayerTableRecord
    {
        private bool plottable = true;
        public bool IsPlottable { get => plottable; set { Modifying(); plottable = value; } }
    }

    public class Arc : Entity
    {
        private Point3d center;
        private double radius, startAngle, endAngle;
        public Arc() { }
        public Arc(Point3d center, double radius, double startAngle, double endAngle) { this.center = center; this.radius = radius; this.startAngle = startAngle; this.endAngle = endAngle; }
        public Arc(Point3d center, Vector3d normal, double radius, double startAngle, double endAngle) : this(center, radius, startAngle, endAngle) { }
        public Point3d Center { get => center; set { Modifying(); center = value; } }
        public double Radius { get => radius; set { Modifying(); radius = value; } }
        public double StartAngle { get => startAngle; set { Modifying(); startAngle = value; } }
        public double EndAngle { get => endAngle; set { Modifying(); endAngle = value; } }
        public Point3d StartPoint => new Point3d(center.X + radius * Math.Cos(startAngle), center.Y + radius * Math.Sin(startAngle), center.Z);
        public Point3d EndPoint => new Point3d(center.X + radius * Math.Cos(endAngle), center.Y + radius * Math.Sin(endAngle), center.Z);
        internal override IEnumerable<LineSegment3d> Segments() => Chain(ArcPoints(center, radius, startAngle, endAngle), false);
        public override void TransformBy(Matrix3d m)
        {
            base.TransformBy(m);
            var s = StartPoint.TransformBy(m); var e = EndPoint.TransformBy(m);
            radius *= Vector3d.XAxis.TransformBy(m).Length; center = center.TransformBy(m);
            startAngle = Math.Atan2(s.Y - center.Y, s.X - center.X); endAngle = Math.Atan2(e.Y - center.Y, e.X - center.X);
        }
        internal override Extents3d? ExtentsIn(Matrix3d m) => Of(ArcPoints(center, radius, startAngle, endAngle).Select(p => p.TransformBy(m)));
        internal override FieldWriter WriteFields() { var w = base.WriteFields(); w.Add("Center", center); w.Add("Radius", radius); w.Add("Start", startAngle); w.Add("End", endAngle); return w; }
        internal override void ReadFields(FieldReader r) { base.ReadFields(r); center = r.Pt("Center"); radius = r.Dbl("Radius"); startAngle = r.Dbl("Start"); endAngle = r.Dbl("End"); }
    }

    public class Ellipse : Entity
    {
        private Point3d center;
        private Vector3d major = Vector3d.XAxis;
        private double ratio = 1;
        public Ellipse() { }
        public Ellipse(Point3d center, Vector3d unitNormal, Vector3d majorAxis, double radiusRatio, double startAngle, double endAngle) { this.center = center; major = majorAxis; ratio = radiusRatio; }
        public Point3d Center { get => center; set { Modifying(); center = value; } }
        public Vector3d MajorAxis => major;
        public double RadiusRatio { get => ratio; set { Modifying(); ratio = value; } }
        private List<Point3d> Outline()
        {
            var minor = new Vector3d(-major.Y, major.X, 0) * ratio;
            return Enumerable.Range(0, 65).Select(i => 2 * Math.PI * i / 64).Select(t => center + major * Math.Cos(t) + minor * Math.Sin(t)).ToList();
        }
        internal override IEnumerable<LineSegment3d> Segments() => Chain(Outline(), false);
        public override void TransformBy(Matrix3d m) { base.TransformBy(m); center = center.TransformBy(m); major = major.TransformBy(m); }
        internal override Extents3d? ExtentsIn(Matrix3d m) => Of(Outline().Select(p => p.TransformBy(m)));
        internal override FieldWriter WriteFields() { var w = base.WriteFields(); w.Add("Center", center); w.Add("Major", new Point3d(major.X, major.Y, major.Z)); w.Add("Ratio", ratio); return w; }
        internal override void ReadFields(FieldReader r) { base.ReadFields(r); center = r.Pt("Center"); var a = r.Pt("Major"); major = new Vector3d(a.X, a.Y, a.Z); ratio = r.Dbl("Ratio", 1); }
    }

    public enum Poly2dType { SimplePoly = 0, FitCurvePoly = 1, QuadSplinePoly = 2, CubicSplinePoly = 3 }

    /// <summary>A 2D polyline of the older kind, kept as its vertex points.</summary>
    public class Polyline2d : Entity, IEnumerable
    {
        private readonly List<Point3d> vertices = new List<Point3d>();
        private bool closed;
        public Polyline2d() { }
        public Polyline2d(Poly2dType type, Point3dCollection vertices, double elevation, bool closed, double startWidth, double endWidth, DoubleCollection bulges)
        { foreach (Point3d p in vertices) this.vertices.Add(p); this.closed = closed; }
        public bool Closed { get => closed; set { Modifying(); closed = value; } }
        public Point3d StartPoint => vertices.FirstOrDefault();
        public Point3d EndPoint => closed ? StartPoint : vertices.LastOrDefault();
        internal override IEnumerable<LineSegment3d> Segments() => Chain(vertices, closed);
        public override void TransformBy(Matrix3d m) { base.TransformBy(m); for (int i = 0; i < vertices.Count; i++) vertices[i] = vertices[i].TransformBy(m); }
        internal override Extents3d? ExtentsIn(Matrix3d m) => Of(vertices.Select(p => p.TransformBy(m)));
        public IEnumerator GetEnumerator() => vertices.GetEnumerator();
        internal override FieldWriter WriteFields()
        {
            var w = base.WriteFields();
            w.Add("Vertices", string.Join(" ", vertices.Select(p => FieldWriter.Num(p.X) + "," + FieldWriter.Num(p.Y) + "," + FieldWriter.Num(p.Z)))); w.Add("Closed", closed);
            return w;
        }
        internal override void ReadFields(FieldReader r)
        {
            base.ReadFields(r);
            vertices.Clear();
            foreach (var v in r.Str("Vertices", "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
            { var n = v.Split(',').Select(t => double.Parse(t, CultureInfo.InvariantCulture)).ToArray(); vertices.Add(new Point3d(n[0], n[1], n[2])); }
            closed = r.Bool("Closed");
        }
    }

    public class ViewTableRecord : SymbolTableRecord
    {
        public Point2d CenterPoint { get; set; }
        public double Height { get; set; } = 300;
        public double Width { get; set; } = 400;
        public Point3d Target { get; set; }
        public Vector3d ViewDirection { get; set; } = Vector3d.ZAxis;
        public double ViewTwist { get; set; }
    }

    public partial class ViewportTableRecord : SymbolTableRecord
    {
        public Point2d GridIncrements { get; set; } = new Point2d(10, 10);
        public bool GridEnabled { get; set; }
    }

    /// <summary>The working database is the active document's.</summary>
    public static class HostApplicationServices
    {
        public static Database WorkingDatabase => Application.DocumentManager.MdiActiveDocument?.Database;
    }
}

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public struct FontDescriptor
    {
        public string TypeFace { get; }
        public bool Bold { get; }
        public bool Italic { get; }
        public int CharacterSet { get; }
        public int PitchAndFamily { get; }
        public FontDescriptor(string typeFace, bool bold, bool italic, int characterSet, int pitchAndFamily)
        { TypeFace = typeFace; Bold = bold; Italic = italic; CharacterSet = characterSet; PitchAndFamily = pitchAndFamily; }
    }

    public partial class SubEntityTraits
    {
        public short Color { get; set; }
        public int TrueColor { get; set; }
    }

    public partial class WorldDraw
    {
        public SubEntityTraits SubEntityTraits { get; } = new SubEntityTraits();
    }

    /// <summary>What is drawn is counted; the stand-in renders nothing.</summary>
    public partial class WorldGeometry
    {
        public int Count { get; private set; }
        public bool WorldLine(Geometry.Point3d startPoint, Geometry.Point3d endPoint) { Count++; return true; }
        public bool Polyline(Geometry.Point3dCollection points, Geometry.Vector3d normal, IntPtr subEntityMarker) { Count++; return points.Count > 1; }
        public bool Polygon(Geometry.Point3dCollection points) { Count++; return points.Count > 2; }
        public Geometry.Matrix3d ModelToWorldTransform => Geometry.Matrix3d.Identity;
    }
}
