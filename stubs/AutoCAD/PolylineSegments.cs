// Stand-in for the AutoCAD .NET API: 2D curves of a polyline's segments (Autodesk.AutoCAD.Geometry)
// and the segment and hatch edge kinds (Autodesk.AutoCAD.DatabaseServices), worked out from the
// polyline's vertices and bulges. Not Autodesk's code.
using System;
using System.Collections;
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.Geometry
{
    /// <summary>
    /// The stub keeps only the end points. AutoCAD's Curve2d can also give points, lengths and
    /// distances along the curve, which the stub's curves cannot.
    /// </summary>
    public abstract class Curve2d
    {
        public Point2d StartPoint { get; protected set; }
        public Point2d EndPoint { get; protected set; }
    }

    public class LineSegment2d : Curve2d
    {
        public LineSegment2d(Point2d start, Point2d end) { StartPoint = start; EndPoint = end; }
    }

    /// <summary>
    /// The stub keeps only the end points, centre and radius. AutoCAD's CircularArc2d also gives
    /// its angles and whether it runs clockwise.
    /// </summary>
    public class CircularArc2d : Curve2d
    {
        public Point2d Center { get; }
        public double Radius { get; }
        /// <summary>The arc from start to end whose bulge is the tangent of a quarter of its included angle.</summary>
        internal CircularArc2d(Point2d start, Point2d end, double bulge)
        {
            StartPoint = start; EndPoint = end;
            double dx = end.X - start.X, dy = end.Y - start.Y, chord = Math.Sqrt(dx * dx + dy * dy);
            double sagitta = bulge * chord / 2, offset = (chord / 2) * (1 - bulge * bulge) / (2 * bulge);
            Radius = Math.Abs((chord * chord / 4 + sagitta * sagitta) / (2 * sagitta));
            Center = new Point2d((start.X + end.X) / 2 - dy / chord * offset, (start.Y + end.Y) / 2 + dx / chord * offset);
        }
    }

    public class Curve2dCollection : IEnumerable
    {
        private readonly List<Curve2d> items = new List<Curve2d>();
        public int Count => items.Count;
        public Curve2d this[int index] => items[index];
        public int Add(Curve2d value) { items.Add(value); return items.Count - 1; }
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum SegmentType { Line = 0, Arc = 1, Coincident = 2, Point = 3, Empty = 4 }

    public enum HatchEdgeType { Polyline = 0, Line = 1, CircularArc = 2, EllipticalArc = 3, Spline = 4 }

    public partial class Polyline
    {
        private Point2d SegmentEnd(int index) => GetPoint2dAt((index + 1) % NumberOfVertices);

        public SegmentType GetSegmentType(int index)
        {
            if (NumberOfVertices == 1) return SegmentType.Point;
            if (index == NumberOfVertices - 1 && !Closed) return SegmentType.Empty;
            if (GetPoint2dAt(index).IsEqualTo(SegmentEnd(index))) return SegmentType.Coincident;
            return GetBulgeAt(index) == 0 ? SegmentType.Line : SegmentType.Arc;
        }

        public LineSegment2d GetLineSegment2dAt(int index) => new LineSegment2d(GetPoint2dAt(index), SegmentEnd(index));
        public CircularArc2d GetArcSegment2dAt(int index) => new CircularArc2d(GetPoint2dAt(index), SegmentEnd(index), GetBulgeAt(index));
    }
}
