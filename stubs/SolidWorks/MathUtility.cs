// Stand-in for the SolidWorks math utilities (SolidWorks.Interop.sldworks): points, vectors and
// transforms with real math. A transform's ArrayData is 16 numbers: a 3x3 rotation by rows (0-8),
// a translation (9-11), a scale (12) and three unused; a point p becomes scale * (p x R) + t, a
// vector v becomes scale * (v x R).
using System;
using System.Linq;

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
