partial class Module1
{
    /// <summary>
    /// Returns 0 unless both faces are valid, 1 for the same face, 2 when the indices sum to 5, 24
    /// or 34, else 3; faces 2 and 3 sum to 5, giving 2.
    /// </summary>
    internal static unsafe int ClassifyFacePair(CCavityPoints* points, int FaceIndex1, int FaceIndex2)
    {
        int result = 0;
        int sum = FaceIndex1 + FaceIndex2;
        if (IsValidFace(points, FaceIndex1) && IsValidFace(points, FaceIndex2))
        {
            if (FaceIndex1 == FaceIndex2)
            {
                result = 1;
            }
            else if (sum == 5 || sum == 34 || sum == 24)
            {
                result = 2;
            }
            else
            {
                result = 3;
            }
        }
        return result;
    }

    internal static unsafe bool IsSpecialFace(CCavityPoints* points, int FaceIndex)
    {
        // The points argument is not read; only indices 1, 2 and 8 count.
        return FaceIndex == 1 || FaceIndex == 2 || FaceIndex == 8;
    }

    internal static unsafe void WrapAngleRadians(CCavityPoints* points, double* angle)
    {
        // Rounds up to whole degrees, then shifts by 180; 0 radians gives 180 degrees, so pi.
        int degrees = (int)ceil(*angle * 57.29577951308238);
        // C# remainder keeps the sign, so sums below zero stay negative.
        degrees = (degrees + 180) % 360;
        *angle = degrees * 0.017453292519943278;
    }

    internal static unsafe void LoadMatrixFromFile(CDAG_Matrix* matrix, std.DoubleVector* filename)
    {
        // Only the filename vector is released; the matrix is left untouched.
        ReleaseDoubleVector(filename);
    }

    internal static unsafe int ReadOcInt(oc* value)
    {
        // Reads the first four bytes at value as an int.
        return *(int*)value;
    }
}
