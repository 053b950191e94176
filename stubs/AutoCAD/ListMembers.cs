// Stand-in for the AutoCAD .NET API, what the list parts (043 net list, 014, 057, 068) call beyond
// the rest of the stand-in: 2D vectors, points compared within a tolerance, erased-owner checks,
// hatches (kept only as an entity kind: the stand-in draws no fill), and the point-monitor
// context that 043's error-dot resizing reads. The stand-in has no screen: its one view shows one
// pixel per drawing unit. Not Autodesk's code.
using System;
using System.Linq;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.Geometry
{
    public partial struct Vector2d
    {
        public double X { get; }
        public double Y { get; }
        public Vector2d(double x, double y) { X = x; Y = y; }
        public double Length => Math.Sqrt(X * X + Y * Y);
    }

    public partial struct Point2d
    {
        public Vector2d GetVectorTo(Point2d p) => new Vector2d(p.X - X, p.Y - Y);
    }

    public partial struct Point3d
    {
        /// <summary>Within the tolerance's distance (the stand-in's Tolerance keeps one value, EqualVector).</summary>
        public bool IsEqualTo(Point3d p, Tolerance tolerance) => DistanceTo(p) <= tolerance.EqualVector;
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial struct ObjectId
    {
        /// <summary>Erased, or owned (at any level) by an erased object.</summary>
        public bool IsEffectivelyErased => Target != null && (Target.IsErased || (!Target.OwnerId.IsNull && Target.OwnerId.IsEffectivelyErased));
    }

    /// <summary>Row kinds of a table style, as TableStyle.SetTextHeight's flags.</summary>
    public enum RowType { DataRow = 1, TitleRow = 2, HeaderRow = 4 }

    public partial class Table
    {
        /// <summary>The table style's name: its key in the dictionary that owns it ("" without a style).</summary>
        public string TableStyleName
        {
            get
            {
                if (TableStyle.IsNull || !TableStyle.IsValid || !(TableStyle.Target.OwnerId.Target is DBDictionary styles)) return "";
                foreach (DBDictionaryEntry e in styles) if (e.Value == TableStyle) return e.Key;
                return "";
            }
        }
    }

    /// <summary>A cell's block content (block definition, scale, auto-scale and attribute values), kept
    /// with the cell's data under reserved keys so that it is saved with the drawing.</summary>
    public partial class Cell
    {
        private const string BlockKey = "\u0001Block", ScaleKey = "\u0001BlockScale", AutoScaleKey = "\u0001BlockAutoScale", AttributeKey = "\u0001Attribute ";
        private string Get(string key) => Cells().First().Data.TryGetValue(key, out var v) ? Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture) : null;
        private void Put(string key, string value) { table.Change(); Cells().First().Data[key] = value; }

        internal ObjectId BlockTableRecordId
        {
            get { var h = Get(BlockKey); return h == null || table.Database == null ? ObjectId.Null : table.Database.GetObjectId(false, new Handle(Convert.ToInt64(h, 16)), 0); }
            set => Put(BlockKey, value.Handle.ToString());
        }
        internal double BlockScale { get => double.TryParse(Get(ScaleKey), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out var d) ? d : 1; set => Put(ScaleKey, FieldWriter.Num(value)); }
        internal bool IsAutoScale { get => Get(AutoScaleKey) != "0"; set => Put(AutoScaleKey, value ? "1" : "0"); }

        /// <summary>Sets the value of the block content's attribute defined by attDefId.</summary>
        public void SetBlockAttributeValue(ObjectId attDefId, string value) => Put(AttributeKey + attDefId.Handle, value ?? "");
    }

    public partial class Hatch : Entity
    {
        /// <summary>No boundary is kept, so a hatch has no extents.</summary>
        internal override Extents3d? ExtentsIn(Matrix3d m) => null;
    }

    /// <summary>A cell content's block, scale and attribute values: the cell's own.</summary>
    public sealed partial class CellContent
    {
        public ObjectId BlockTableRecordId { get => cell.BlockTableRecordId; set => cell.BlockTableRecordId = value; }
        public double Scale { get => cell.BlockScale; set => cell.BlockScale = value; }
        public bool IsAutoScale { get => cell.IsAutoScale; set => cell.IsAutoScale = value; }
        public void SetBlockAttributeValue(ObjectId attDefId, string value) => cell.SetBlockAttributeValue(attDefId, value);
    }
}

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class Viewport
    {
        public double PixelsPerUnit { get; set; } = 1;
        public Point2d GetNumPixelsInUnitSquare(Point3d point) => new Point2d(PixelsPerUnit, PixelsPerUnit);
    }

    public class ViewportDraw
    {
        public Viewport Viewport { get; } = new Viewport();
    }
}

namespace Autodesk.AutoCAD.EditorInput
{
    public class InputPointContext
    {
        public GraphicsInterface.ViewportDraw DrawContext { get; } = new GraphicsInterface.ViewportDraw();
    }

    public class PointMonitorEventArgs : EventArgs
    {
        public InputPointContext Context { get; } = new InputPointContext();
    }
}
