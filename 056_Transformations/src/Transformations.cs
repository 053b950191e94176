/*
 * Computes 3D geometry for vectors, points, lines, planes and 4x4 matrices laid out for row
 * vectors: a point is multiplied as (x, y, z, 1) times the matrix, so translation sits in row 3.
 * GeometryFunctions builds rotation and translation matrices, chains them with
 * multiplyTwoMatrices, applies them with multiplyVectorWithMatrix, and finds angles and
 * plane–plane or plane–line intersections. Intersections come back in result objects whose exists
 * flag must be checked before reading intersectionResult. Bad input raises a Visual Basic run-time
 * error carrying a code from Constants and, mostly, a localized message from ResManager.
 */
namespace Transformations
{
    internal static class Constants
    {
        /// <summary>
        /// PI and the degree/radian factors are rounded to nine significant digits, so ACos, which
        /// uses PI, is only accurate to about that precision.
        /// </summary>
        public const double PI = 3.14159265;
        public const double DegToRad = 0.0174532925;
        public const double RadToDeg = 57.2957795;
        /// <summary>
        /// Absolute tolerance applied unscaled to lengths and dot products, so whether a vector
        /// counts as zero, or two directions as parallel, depends on their magnitudes; a normal of
        /// length 0.00005 is rejected as a zero vector.
        /// </summary>
        public const double EPSILON = 0.0001;

        [System.Runtime.InteropServices.DllImport("user32", EntryPoint = "SetParent", ExactSpelling = true, CharSet = System.Runtime.InteropServices.CharSet.Ansi, SetLastError = true)]
        public static extern int SetParent(int hWndChild, int hWndNewParent);

        /// <summary>
        /// Error numbers passed, cast to int, to each raised run-time error; the values are
        /// consecutive, each one greater than the last, so zeroVector through invalidInput follow
        /// errorBase in order.
        /// </summary>
        public static readonly decimal errorBase = -2147220992m;
        public static readonly decimal zeroVector = -2147220991m;
        public static readonly decimal accessingNonExistentResult = -2147220990m;
        public static readonly decimal invalidFace = -2147220989m;
        public static readonly decimal inputOutOfRange = -2147220988m;
        public static readonly decimal invalidInput = -2147220987m;
    }

    /// <summary>
    /// Of the public methods, only multiplyVectorWithScalar and createRotationMatrix change an
    /// object they receive; the others read their ref arguments and return new objects or numbers.
    /// </summary>
    public class GeometryFunctions
    {
        private VestLocalization.ResManager oResManager;

        public GeometryFunctions()
        {
            oResManager = new VestLocalization.ResManager();
        }

        /// <summary>
        /// Builds a rotation by angle radians about axis for row vectors: each entry is the
        /// transpose of the usual column-vector form. For angle π/2 about (0, 0, 1), sine is 1 and
        /// cosine 0, putting 1 at [0,1] and -1 at [1,0], and multiplyVectorWithMatrix then maps (1,
        /// 0, 0) to (0, 1, 0). An axis shorter than EPSILON raises a zeroVector error.
        /// </summary>
        public Matrix4x4 createRotationMatrix(ref double angle, ref Vector3D axis)
        {
            if (System.Math.Abs(axis.length()) < Constants.EPSILON)
                Microsoft.VisualBasic.Information.Err().Raise((int)Constants.zeroVector, "GeometryFunctions.createRotationMatrix", oResManager.GetString("ZeroVectorusedasrotationaxis"), null, null);

            Matrix4x4 matrix = new Matrix4x4();
            // The entry formulas assume a unit axis; because axis refers to the caller's object,
            // the caller's vector stays normalized afterwards.
            axis.normalize();

            double sine = System.Math.Sin(angle);
            double cosine = System.Math.Cos(angle);
            // Weight on every axis-product term; at angle 0 it is 0 and cosine is 1, so only 1s
            // remain on the diagonal and the result is the identity.
            double invCos = 1.0 - cosine;

            short i1 = 0, j1 = 0;
            double v1 = axis.X * axis.X * invCos + cosine;
            matrix.setAt(ref i1, ref j1, ref v1);

            short i2 = 0, j2 = 1;
            double v2 = axis.X * axis.Y * invCos - axis.Z * sine;
            // The indices are passed column first, so this value is stored at row 1, column 0.
            matrix.setAt(ref j2, ref i2, ref v2);

            short i3 = 0, j3 = 2;
            double v3 = axis.X * axis.Z * invCos + axis.Y * sine;
            // Likewise swapped: this value is stored at row 2, column 0.
            matrix.setAt(ref j3, ref i3, ref v3);

            short i4 = 3, j4 = 0;
            double v4 = 0.0;
            matrix.setAt(ref i4, ref j4, ref v4);

            short i5 = 0, j5 = 1;
            double v5 = axis.X * axis.Y * invCos + axis.Z * sine;
            matrix.setAt(ref i5, ref j5, ref v5);

            short i6 = 1, j6 = 1;
            double v6 = axis.Y * axis.Y * invCos + cosine;
            matrix.setAt(ref i6, ref j6, ref v6);

            short i7 = 2, j7 = 1;
            double v7 = axis.Y * axis.Z * invCos - axis.X * sine;
            matrix.setAt(ref i7, ref j7, ref v7);

            short i8 = 3, j8 = 1;
            double v8 = 0.0;
            matrix.setAt(ref i8, ref j8, ref v8);

            short i9 = 0, j9 = 2;
            double v9 = axis.X * axis.Z * invCos - axis.Y * sine;
            matrix.setAt(ref i9, ref j9, ref v9);

            short i10 = 1, j10 = 2;
            double v10 = axis.Y * axis.Z * invCos + axis.X * sine;
            matrix.setAt(ref i10, ref j10, ref v10);

            short i11 = 2, j11 = 2;
            double v11 = axis.Z * axis.Z * invCos + cosine;
            matrix.setAt(ref i11, ref j11, ref v11);

            short i12 = 3, j12 = 2;
            double v12 = 0.0;
            matrix.setAt(ref i12, ref j12, ref v12);

            // Column 3 is 0, 0, 0, 1; multiplyVectorWithMatrix never reads that column, so it
            // matters only when matrices are multiplied together.
            short i13 = 0, j13 = 3;
            double v13 = 0.0;
            matrix.setAt(ref i13, ref j13, ref v13);

            short i14 = 1, j14 = 3;
            double v14 = 0.0;
            matrix.setAt(ref i14, ref j14, ref v14);

            short i15 = 2, j15 = 3;
            double v15 = 0.0;
            matrix.setAt(ref i15, ref j15, ref v15);

            short i16 = 3, j16 = 3;
            double v16 = 1.0;
            matrix.setAt(ref i16, ref j16, ref v16);

            return matrix;
        }

        /// <summary>
        /// Identity matrix with the translation in row 3, columns 0 to 2, which
        /// multiplyVectorWithMatrix adds to each point: translating (1, 2, 3) by (10, 0, 0) gives
        /// (11, 2, 3). Entries not set stay zero from the new array.
        /// </summary>
        public Matrix4x4 createTranslationMatrix(ref Vector3D translationVector)
        {
            Matrix4x4 matrix = new Matrix4x4();

            // row0
            short idx1 = 0, idx2a = 0;
            double val1 = 1.0;
            matrix.setAt(ref idx1, ref idx2a, ref val1);

            // row1
            short idx1b = 1, idx2b = 1;
            double val1b = 1.0;
            matrix.setAt(ref idx1b, ref idx2b, ref val1b);

            // row2
            short idx1c = 2, idx2c = 2;
            double val1c = 1.0;
            matrix.setAt(ref idx1c, ref idx2c, ref val1c);

            // row3
            short idx1d = 3, idx2d = 3;
            double val1d = 1.0;
            matrix.setAt(ref idx1d, ref idx2d, ref val1d);

            // translation row elements
            short r3c0 = 3, col0 = 0;
            double v3c0 = translationVector.X;
            matrix.setAt(ref r3c0, ref col0, ref v3c0);

            short r3c1 = 3, col1 = 1;
            double v3c1 = translationVector.Y;
            matrix.setAt(ref r3c1, ref col1, ref v3c1);

            short r3c2 = 3, col2 = 2;
            double v3c2 = translationVector.Z;
            matrix.setAt(ref r3c2, ref col2, ref v3c2);

            return matrix;
        }

        /// <summary>
        /// Finds the line shared by two planes: its direction is n1 × n2, and its point is c1·n1 +
        /// c2·n2 solving n1·p = d1 and n2·p = d2, where each d is the normal dotted with the
        /// plane's point; that is the line's point closest to the origin. Both normals must be set,
        /// since an unset normal is null. Parallel or coincident planes return a result whose
        /// exists is false.
        /// </summary>
        public PPXSectionResult getPlanePlaneIntersection(
            ref Plane plane1, ref Plane plane2)
        {
            PPXSectionResult intersectionResult = new PPXSectionResult();
            Vector3D lineDirectionVector;
            double multiple1;
            double multiple2;
            double firstDotProduct;
            double dotProduct1_1;
            double dotProduct1_2;
            double dotProduct2_2;
            Vector3D pointVector;
            Vector3D resultVector1;
            Vector3D resultVector2;
            Vector3D resultVector3;
            Point.Point3D pointOnLine;
            Line3D pointLine;

            Vector3D v1 = plane1.normalVector;
            Vector3D v2 = plane2.normalVector;
            lineDirectionVector = getCrossProduct(ref v1, ref v2);

            // Normals whose cross product is shorter than EPSILON count as parallel; the empty
            // result is returned without raising.
            if (System.Math.Abs(lineDirectionVector.length()) < Constants.EPSILON)
                return intersectionResult;

            pointVector = new Vector3D();

            Point.Point3D p = plane1.pointInPlane;
            initializeVectorWithPoint(ref pointVector, ref p);
            v2 = plane1.normalVector;
            // pointVector is refilled with plane2's point next, so d1 must be taken here first.
            firstDotProduct = getDotProduct(ref v2, ref pointVector);

            p = plane2.pointInPlane;
            initializeVectorWithPoint(ref pointVector, ref p);
            v2 = plane2.normalVector;
            // multiple2 holds d2 for now and is overwritten with the second coefficient below.
            multiple2 = getDotProduct(ref v2, ref pointVector);

            v2 = plane1.normalVector;
            Vector3D v3 = plane2.normalVector;
            dotProduct1_2 = getDotProduct(ref v2, ref v3);

            v3 = plane1.normalVector;
            v2 = plane1.normalVector;
            dotProduct1_1 = getDotProduct(ref v3, ref v2);

            v2 = plane2.normalVector;
            v3 = plane2.normalVector;
            dotProduct2_2 = getDotProduct(ref v2, ref v3);

            // Cramer's rule on the 2x2 system; the shared denominator is minus the squared length
            // of n1 × n2, so it is nonzero once the parallel test has passed. This must run before
            // multiple2 is reassigned, because it reads d2 from multiple2.
            multiple1 =
                ((multiple2 * dotProduct1_2) - (firstDotProduct * dotProduct2_2)) /
                ((dotProduct1_2 * dotProduct1_2) - (dotProduct1_1 * dotProduct2_2));

            // Example: plane z = 0 with n1 = (0, 0, 1) through the origin and plane x = 2 with n2
            // = (1, 0, 0) through (2, 0, 0) give d1 = 0, d2 = 2, n1·n2 = 0 and both squared
            // lengths 1, so multiple1 = 0 and multiple2 = (0 - 2)/(0 - 1) = 2: the point is (2, 0,
            // 0) and the direction (0, 1, 0).
            multiple2 =
                ((firstDotProduct * dotProduct1_2) - (multiple2 * dotProduct1_1)) /
                ((dotProduct1_2 * dotProduct1_2) - (dotProduct1_1 * dotProduct2_2));

            // multiplyVectorWithScalar scales the object it receives in place, so it is given a
            // copy of each plane's normal rather than the normal itself.
            v3 = copyVector(plane1.normalVector);
            resultVector1 = multiplyVectorWithScalar(ref v3, ref multiple1);

            v3 = copyVector(plane2.normalVector);
            resultVector2 = multiplyVectorWithScalar(ref v3, ref multiple2);

            resultVector3 = addTwoVectors(ref resultVector1, ref resultVector2);

            // Point3D is a struct, so assigning all three fields makes the local fully assigned
            // without a constructor.
            pointOnLine.X = resultVector3.X;
            pointOnLine.Y = resultVector3.Y;
            pointOnLine.Z = resultVector3.Z;

            pointLine = new Line3D();
            // The direction is not normalized; its length is |n1||n2| times the sine of the angle
            // between the normals. The setter's zero check cannot fire, as the parallel test
            // already passed.
            pointLine.directionVector = lineDirectionVector;
            pointLine.pointOnLine = pointOnLine;

            intersectionResult.intersectionResult = pointLine;

            return intersectionResult;
        }

        /// <summary>
        /// A new object, so scaling it in place leaves the source vector unchanged.
        /// </summary>
        private Vector3D copyVector(Vector3D vector)
        {
            Vector3D copy = new Vector3D();
            copy.X = vector.X;
            copy.Y = vector.Y;
            copy.Z = vector.Z;
            return copy;
        }

        /// <summary>
        /// Overwrites an existing vector's components, letting the caller reuse one vector for both
        /// planes' points.
        /// </summary>
        private void initializeVectorWithPoint(ref Vector3D vector, ref Point.Point3D point)
        {
            vector.X = point.X;
            vector.Y = point.Y;
            vector.Z = point.Z;
        }

        /// <summary>
        /// Solves n·(l0 + t·d - p0) = 0 for the line l0 + t·d, so t = n·(p0 - l0)/(n·d). For the
        /// plane z = 5 with n = (0, 0, 1) and the line from (1, 1, 0) along (0, 0, 2): n·d = 2,
        /// n·(p0 - l0) = 5, t = 2.5, point (1, 1, 5).
        /// </summary>
        public LPXSectionResult getPlaneLineIntersection(ref Plane intersectionPlane, ref Line3D line)
        {
            LPXSectionResult intersectionResult = new LPXSectionResult();

            double dotProductResult1 = 0;
            double dotProductResult2 = 0;
            double Multiple = 0;
            Vector3D POL = new Vector3D();
            Vector3D intersectionVector = new Vector3D();
            Point.Point3D intersectionPoint;
            Vector3D v1, v2, v3;

            v1 = intersectionPlane.normalVector;
            v2 = line.directionVector;
            dotProductResult1 = getDotProduct(ref v1, ref v2);

            // A line parallel to the plane, including one lying in it, yields exists false; the
            // test uses the unnormalized product, so short vectors reach it sooner.
            if (System.Math.Abs(dotProductResult1) < Constants.EPSILON)
                return intersectionResult;

            POL.X = intersectionPlane.pointInPlane.X - line.pointOnLine.X;
            POL.Y = intersectionPlane.pointInPlane.Y - line.pointOnLine.Y;
            POL.Z = intersectionPlane.pointInPlane.Z - line.pointOnLine.Z;

            v3 = intersectionPlane.normalVector;
            dotProductResult2 = getDotProduct(ref v3, ref POL);

            // t may be negative; the line is infinite both ways, so the point can lie behind
            // pointOnLine.
            Multiple = dotProductResult2 / dotProductResult1;

            v2 = copyVector(line.directionVector);
            // A copy of the line's direction is scaled in place by t.
            intersectionVector = multiplyVectorWithScalar(ref v2, ref Multiple);

            intersectionPoint = new Point.Point3D();
            intersectionPoint.X = line.pointOnLine.X + intersectionVector.X;
            intersectionPoint.Y = line.pointOnLine.Y + intersectionVector.Y;
            intersectionPoint.Z = line.pointOnLine.Z + intersectionVector.Z;

            intersectionResult.intersectionResult = intersectionPoint;

            return intersectionResult;
        }

        /// <summary>
        /// Returns the unsigned angle in radians, 0 to π, from cos θ = (a·b)/(|a||b|); for (1, 0,
        /// 0) and (0, 1, 0) the cosine is 0 and the result about 1.5708. A vector shorter than
        /// EPSILON raises a zeroVector error.
        /// </summary>
        public double getAngleBetweenVectors(ref Vector3D vector1, ref Vector3D vector2)
        {
            double lengthVector1 = vector1.length();
            double lengthVector2 = vector2.length();

            if (System.Math.Abs(lengthVector1) < Constants.EPSILON ||
                System.Math.Abs(lengthVector2) < Constants.EPSILON)
                Microsoft.VisualBasic.Information.Err().Raise((int)Constants.zeroVector, "GeometryFunctions.getAngleBetweenVectors", oResManager.GetString("Canotfindanglewithazerovector"), null, null);

            double sum = getDotProduct(ref vector1, ref vector2);
            // Clamping stops rounding, such as 1.0000000002 for parallel vectors, from reaching
            // ACos's out-of-range error.
            double cosTheta = System.Math.Max(-1.0, System.Math.Min(1.0, sum / (lengthVector1 * lengthVector2)));

            return ACos(cosTheta);
        }

        /// <summary>
        /// Uses acos(X) = atan(-X / sqrt(1 - X²)) + π/2 inside (-1, 1); X = 0.5 gives atan(-0.577)
        /// + π/2 = π/3. The endpoints are separate cases because the square root is zero there.
        /// Anything else, NaN included since its comparisons are all false, raises inputOutOfRange.
        /// </summary>
        private double ACos(double X)
        {
            double result = 0;

            if (X > -1 && X < 1)
                result = (System.Math.Atan(-X / System.Math.Sqrt(-X * X + 1)) + Constants.PI / 2);
            else if (X == 1)
                result = 0;
            else if (X == -1)
                result = Constants.PI;
            else
                Microsoft.VisualBasic.Information.Err().Raise((int)Constants.inputOutOfRange, "GeometryFunctions.ACos", "Can't find ArcCosine of values outside the range [-1,1]", null, null);

            return result;
        }

        /// <summary>
        /// Right-handed vector1 × vector2 in a new vector; swapping the arguments negates it, e.g.
        /// (1, 0, 0) × (0, 1, 0) is (0, 0, 1).
        /// </summary>
        public Vector3D getCrossProduct(ref Vector3D vector1, ref Vector3D vector2)
        {
            Vector3D vectorResult = new Vector3D();
            vectorResult.X = (vector2.Z * vector1.Y) - (vector2.Y * vector1.Z);
            vectorResult.Y = (vector2.X * vector1.Z) - (vector2.Z * vector1.X);
            vectorResult.Z = (vector2.Y * vector1.X) - (vector2.X * vector1.Y);
            return vectorResult;
        }

        public double getDotProduct(ref Vector3D vector1, ref Vector3D vector2)
        {
            return (vector1.X * vector2.X + vector1.Y * vector2.Y + vector1.Z * vector2.Z);
        }

        /// <summary>
        /// Scales vector in place and returns that same object; callers in this class pass a copy
        /// when the original must stay unchanged.
        /// </summary>
        public Vector3D multiplyVectorWithScalar(ref Vector3D vector, ref double scalar)
        {
            vector.X = vector.X * scalar;
            vector.Y = vector.Y * scalar;
            vector.Z = vector.Z * scalar;
            return vector;
        }

        public Vector3D addTwoVectors(ref Vector3D vector1, ref Vector3D vector2)
        {
            Vector3D vectorResult = new Vector3D();
            vectorResult.X = vector1.X + vector2.X;
            vectorResult.Y = vector1.Y + vector2.Y;
            vectorResult.Z = vector1.Z + vector2.Z;
            return vectorResult;
        }

        /// <summary>
        /// result[i, j] = Σk matrix1[i, k]·matrix2[k, j], written to a new matrix, so one object
        /// may be both arguments. With row vectors, v times (matrix1·matrix2) applies matrix1
        /// first: rotation times translation rotates, then translates. getAt and setAt only read
        /// the ref loop counters.
        /// </summary>
        public Matrix4x4 multiplyTwoMatrices(ref Matrix4x4 matrix1, ref Matrix4x4 matrix2)
        {
            Matrix4x4 resultMatrix = new Matrix4x4();

            for (short i = 0; i <= 3; i++)
            {
                for (short j = 0; j <= 3; j++)
                {
                    double sum = 0;
                    for (short k = 0; k <= 3; k++)
                    {
                        sum += (matrix1.getAt(ref i, ref k) * matrix2.getAt(ref k, ref j));
                    }
                    resultMatrix.setAt(ref i, ref j, ref sum);
                }
            }
            return resultMatrix;
        }

        /// <summary>
        /// Each output component c is x·m[0,c] + y·m[1,c] + z·m[2,c] + m[3,c]; column 3 is never
        /// read and there is no division by a w term.
        /// </summary>
        public Vector3D multiplyVectorWithMatrix(ref Vector3D vector, ref Matrix4x4 matrix)
        {
            Vector3D resultVector = new Vector3D();
            double addition = 0;
            short row = 0, column = 0;

            addition = addition + vector.X * matrix.getAt(ref row, ref column);
            row = 1;
            addition = addition + vector.Y * matrix.getAt(ref row, ref column);
            row = 2;
            addition = addition + vector.Z * matrix.getAt(ref row, ref column);
            row = 3;
            // The implied fourth component 1 adds row 3 unscaled, which is where the translation
            // lives.
            addition = addition + matrix.getAt(ref row, ref column);
            resultVector.X = addition;
            addition = 0;

            row = 0; column = 1;
            addition = addition + vector.X * matrix.getAt(ref row, ref column);
            row = 1;
            addition = addition + vector.Y * matrix.getAt(ref row, ref column);
            row = 2;
            addition = addition + vector.Z * matrix.getAt(ref row, ref column);
            row = 3;
            addition = addition + matrix.getAt(ref row, ref column);
            resultVector.Y = addition;
            addition = 0;

            row = 0; column = 2;
            addition = addition + vector.X * matrix.getAt(ref row, ref column);
            row = 1;
            addition = addition + vector.Y * matrix.getAt(ref row, ref column);
            row = 2;
            addition = addition + vector.Z * matrix.getAt(ref row, ref column);
            row = 3;
            addition = addition + matrix.getAt(ref row, ref column);
            resultVector.Z = addition;

            return resultVector;
        }
    }

    /// <summary>
    /// Infinite line through a point along a nonzero direction, which keeps whatever length it was
    /// given.
    /// </summary>
    public class Line3D
    {
        private Vector3D lineDirectionVector;
        private Point.Point3D aPointOnLine;
        private VestLocalization.ResManager oResManager;

        public Line3D()
        {
            oResManager = new VestLocalization.ResManager();
        }

        public Vector3D directionVector
        {
            get { return lineDirectionVector; }
            set
            {
                // The vector object is stored by reference, so later changes the caller makes to
                // it change the line too.
                if (System.Math.Abs(value.length()) < Constants.EPSILON)
                    Microsoft.VisualBasic.Information.Err().Raise((int)Constants.zeroVector, "Line3D.directionVector", oResManager.GetString("Thevectorsuppliedisazerovector"), null, null);

                lineDirectionVector = value;
            }
        }
        /// <summary>
        /// Point3D is a struct, so the getter returns a copy; moving the point means assigning a
        /// whole new Point3D.
        /// </summary>
        public Point.Point3D pointOnLine
        {
            get { return aPointOnLine; }
            set { aPointOnLine = value; }
        }
    }

    /// <summary>
    /// Outcome of getPlaneLineIntersection: exists stays false until intersectionResult is
    /// assigned, and nothing resets it.
    /// </summary>
    public class LPXSectionResult
    {
        private Point.Point3D result;
        private bool resultExists;
        private VestLocalization.ResManager oResManager;

        public LPXSectionResult()
        {
            oResManager = new VestLocalization.ResManager();
        }

        public bool exists { get { return resultExists; } }
        public Point.Point3D intersectionResult
        {
            get
            {
                Point.Point3D pointResult = new Point.Point3D();

                // Check exists first: reading with no stored point raises an
                // accessingNonExistentResult error.
                if (resultExists)
                    pointResult = result;
                else
                    Microsoft.VisualBasic.Information.Err().Raise((int)Constants.accessingNonExistentResult, "LPXSectionResult.intersectionResult", oResManager.GetString("Tryingtoaccessanonexistentresult"), null, null);

                return pointResult;
            }
            set
            {
                result = value;
                // Any assignment, even of the origin, marks the result as existing.
                resultExists = true;
            }
        }
    }

    /// <summary>
    /// 4x4 grid of doubles indexed [row, column], all zero when created; indices outside 0 to 3
    /// make the array throw IndexOutOfRangeException.
    /// </summary>
    public class Matrix4x4
    {
        private double[,] elements = new double[4, 4];

        public double getAt(ref short rowNo, ref short columnNo)
        {
            return elements[rowNo, columnNo];
        }

        public void setAt(ref short rowNo, ref short columnNo, ref double value)
        {
            elements[rowNo, columnNo] = value;
        }
    }

    /// <summary>
    /// Plane through pointInPlane perpendicular to normalVector; the normal need not be unit
    /// length, it is null until set, and pointInPlane defaults to the origin.
    /// </summary>
    public class Plane
    {
        private Vector3D normal;
        private Point.Point3D aPointInPlane;
        private VestLocalization.ResManager oResManager;

        public Plane()
        {
            oResManager = new VestLocalization.ResManager();
        }

        public Vector3D normalVector
        {
            get { return normal; }
            set
            {
                // Rejects normals shorter than EPSILON; the given object is stored by reference.
                if (System.Math.Abs(value.length()) < Constants.EPSILON)
                    Microsoft.VisualBasic.Information.Err().Raise((int)Constants.zeroVector, "Plane.normalVector", oResManager.GetString("Thevectorsuppliedisazerovector"), null, null);

                normal = value;
            }
        }
        public Point.Point3D pointInPlane
        {
            get { return aPointInPlane; }
            set { aPointInPlane = value; }
        }
    }

    /// <summary>
    /// Only contains Point3D, a value type, so each assignment of a point copies its three
    /// coordinates.
    /// </summary>
    public class Point
    {
        public struct Point3D
        {
            public double X;
            public double Y;
            public double Z;
        }
    }

    /// <summary>
    /// Outcome of getPlanePlaneIntersection: exists is false for parallel planes, and the getter
    /// raises accessingNonExistentResult when no line was stored.
    /// </summary>
    public class PPXSectionResult
    {
        private Line3D result;
        private bool resultExists;
        private VestLocalization.ResManager oResManager;

        public PPXSectionResult()
        {
            oResManager = new VestLocalization.ResManager();
        }

        public bool exists { get { return resultExists; } }

        public Line3D intersectionResult
        {
            get
            {
                if (resultExists)
                    return result;

                Microsoft.VisualBasic.Information.Err().Raise((int)Constants.accessingNonExistentResult, "PPXSectionResult.intersectionResult", oResManager.GetString("Tryingtoaccessanonexistentresult"), null, null);
                return null;
            }
            set
            {
                result = value;
                resultExists = true;
            }
        }
    }

    /// <summary>
    /// Mutable reference type, so assigning a Vector3D shares the object; GeometryFunctions copies
    /// normals before scaling them for that reason.
    /// </summary>
    public class Vector3D
    {
        private double xComponent;
        private double yComponent;
        private double zComponent;

        /// <summary>
        /// Divides each component by the length in place; (3, 4, 0) becomes (0.6, 0.8, 0).
        /// </summary>
        public void normalize()
        {
            double len = length();
            // Only an exactly zero vector is skipped to avoid dividing by zero; very short nonzero
            // vectors are still divided.
            if (len == 0.0)
                return;

            xComponent = xComponent / len;
            yComponent = yComponent / len;
            zComponent = zComponent / len;
        }

        public double length()
        {
            return System.Math.Sqrt(xComponent * xComponent + yComponent * yComponent + zComponent * zComponent);
        }

        public double X { get { return xComponent; } set { xComponent = value; } }
        public double Y { get { return yComponent; } set { yComponent = value; } }
        public double Z { get { return zComponent; } set { zComponent = value; } }
    }
}
