/*
 * Checks a geometry library with xUnit: where a line meets a plane, where two planes meet,
 * rotation and translation matrices combined and applied to a point, angles between vectors, and
 * errors for zero vectors. An intersection result carries an exists flag. Reading
 * intersectionResult when exists is false raises an error. Error numbers are read back from the
 * Visual Basic Err object, not from the exception. Small helpers build vectors and planes, so each
 * test states only the numbers it checks.
 */
using System;
using Microsoft.VisualBasic;
using Transformations;
using Xunit;

public class GeometryFunctionsTests
{
    private const int ZeroVector = -2147220991;
    private const int AccessingNonExistentResult = -2147220990;
    private readonly GeometryFunctions geometry = new GeometryFunctions();

    private static Vector3D V(double x, double y, double z) => new Vector3D { X = x, Y = y, Z = z };

    private static Plane MakePlane(Vector3D normal, double x, double y, double z) =>
        new Plane { normalVector = normal, pointInPlane = new Point.Point3D { X = x, Y = y, Z = z } };

    /// <summary>
    /// Asserts that the action throws, then returns the number held by the Visual Basic Err object
    /// afterwards. The thrown exception itself is never inspected.
    /// </summary>
    private static int RaisedNumber(Action action)
    {
        Assert.ThrowsAny<Exception>(action);
        return Information.Err().Number;
    }

    [Fact]
    public void LineHitsPlane_AndAParallelLineHasNoResult()
    {
        var plane = MakePlane(V(0, 0, 1), 0, 0, 5);
        // Only the direction is set, so pointOnLine keeps its default. The expected hit at X 0, Z
        // 5 is where a line along Z through the origin meets the plane z = 5.
        var line = new Line3D { directionVector = V(0, 0, 2) };

        var hit = geometry.getPlaneLineIntersection(ref plane, ref line);

        Assert.True(hit.exists);
        Assert.Equal(5.0, hit.intersectionResult.Z, 9);
        Assert.Equal(0.0, hit.intersectionResult.X, 9);

        var fromThePlane = new Line3D { directionVector = V(0, 0, 2), pointOnLine = new Point.Point3D { Z = 5 } };
        // The first call's result is discarded and the same ref arguments are passed again, so the
        // hit must still exist on the repeated call.
        geometry.getPlaneLineIntersection(ref plane, ref fromThePlane);
        Assert.True(geometry.getPlaneLineIntersection(ref plane, ref fromThePlane).exists);

        // The direction (1,0,0) has a zero dot product with the normal (0,0,1), so the line runs
        // parallel to the plane and never meets it.
        var parallel = new Line3D { directionVector = V(1, 0, 0) };
        var miss = geometry.getPlaneLineIntersection(ref plane, ref parallel);
        Assert.False(miss.exists);
        Assert.Equal(AccessingNonExistentResult, RaisedNumber(() => { var p = miss.intersectionResult; }));
    }

    [Fact]
    public void TwoPlanesMeetInALine_AndParallelPlanesDoNot()
    {
        var top = MakePlane(V(0, 0, 1), 0, 0, 2);
        // The planes z = 2 and x = 3 meet along Y. The direction (0,1,0) is the cross product of
        // (0,0,1) and (1,0,0), and (3,0,2) lies on both planes.
        var side = MakePlane(V(1, 0, 0), 3, 0, 0);

        var line = geometry.getPlanePlaneIntersection(ref top, ref side).intersectionResult;

        Assert.Equal(new[] { 3.0, 0.0, 2.0 }, new[] { line.pointOnLine.X, line.pointOnLine.Y, line.pointOnLine.Z });
        Assert.Equal(new[] { 0.0, 1.0, 0.0 }, new[] { line.directionVector.X, line.directionVector.Y, line.directionVector.Z });

        var floor = MakePlane(V(0, 0, 1), 0, 0, 0);
        geometry.getPlanePlaneIntersection(ref floor, ref side);
        Assert.True(geometry.getPlanePlaneIntersection(ref floor, ref side).exists);

        // The normal (0,0,3) is a scaled copy of top's normal, so the planes are parallel, and at
        // z = 7 against z = 2 they never touch.
        var parallel = MakePlane(V(0, 0, 3), 0, 0, 7);
        var none = geometry.getPlanePlaneIntersection(ref top, ref parallel);
        Assert.False(none.exists);
        Assert.Equal(AccessingNonExistentResult, RaisedNumber(() => { var l = none.intersectionResult; }));
    }

    [Fact]
    public void RotationThenTranslation_MovesAPoint()
    {
        double quarterTurn = Math.PI / 2;
        // The axis has length 5, yet the expected results match a quarter turn about unit Z.
        // Rotating (1,0,0) gives (0,1,0), and shifting X by 10 gives (10,1,0).
        var axis = V(0, 0, 5);
        var shift = V(10, 0, 0);
        var rotation = geometry.createRotationMatrix(ref quarterTurn, ref axis);
        var translation = geometry.createTranslationMatrix(ref shift);
        var both = geometry.multiplyTwoMatrices(ref rotation, ref translation);
        var point = V(1, 0, 0);

        var moved = geometry.multiplyVectorWithMatrix(ref point, ref both);

        Assert.Equal(10.0, moved.X, 9);
        Assert.Equal(1.0, moved.Y, 9);
        Assert.Equal(0.0, moved.Z, 9);
        var turned = geometry.multiplyVectorWithMatrix(ref point, ref rotation);
        Assert.Equal(Math.PI / 2, geometry.getAngleBetweenVectors(ref point, ref turned), 6);
    }

    [Fact]
    public void VectorsAlongTheSameLine_MakeAZeroAngle()
    {
        var diagonal = V(1, 1, 1);
        var longer = V(2, 2, 2);
        // Compared with no tolerance, so scaled copies must give exactly 0.
        Assert.Equal(0.0, geometry.getAngleBetweenVectors(ref diagonal, ref longer));
    }

    [Fact]
    public void ZeroVectors_RaiseTheZeroVectorError()
    {
        double angle = 1;
        var zero = V(0, 0, 0);
        var unit = V(1, 0, 0);

        Assert.Equal(ZeroVector, RaisedNumber(() => geometry.createRotationMatrix(ref angle, ref zero)));
        Assert.Equal(ZeroVector, RaisedNumber(() => geometry.getAngleBetweenVectors(ref unit, ref zero)));
        // The error comes from inside the object initializer, so assigning a zero normalVector to
        // a Plane raises it.
        Assert.Equal(ZeroVector, RaisedNumber(() => new Plane { normalVector = zero }));
    }
}
