internal sealed partial class MatrixTransformer
{
	public static LineSegment Transform(LineSegment A_0, Transform A_1)
	{
		// The result is cast back, so the general overload must return a LineSegment for a line
		// input, or the cast throws InvalidCastException.
		return (LineSegment)Transform((IEntryList)A_0, A_1);
	}

	public static CurveSegment Transform(CurveSegment A_0, Transform A_1)
	{
		return (CurveSegment)Transform((IEntryList)A_0, A_1);
	}

	public static PathData Transform(PathData A_0, Transform A_1)
	{
		SubPath item = null;
		PathData result = new PathData();
		foreach (SubPath item2 in A_0.GetSubPaths())
		{
			SubPath tmp = Transform(item2, A_1);

			item = tmp;

			result.AddSubPath(item);
		}

		return result;
	}

	private static SubPath Transform(SubPath A_0, Transform A_1)
	{
		IEntryList item = null;
		SubPath result = new SubPath();
		// The start point and the segments all pass through the transform.
		result.Add(TransformPoints(A_1, new PointValue[] { A_0.GetStartPoint() })[0]);
		foreach (IEntryList item2 in A_0.GetSegments())
		{
			IEntryList tmp = Transform(item2, A_1);

			item = tmp;

			result.Add(item);
		}

		return result;
	}

	private static PointValue[] TransformPoints(Transform A_0, PointValue[] A_1)
	{
		try
		{
			// Takes entries 0, 1, 3, 4, 6 and 7, skipping 2 and 5, and applies the inverse of that
			// affine matrix to every point, writing into a new array. A TransformException is
			// rethrown as CryptoException4.
			AffineMatrix aff_ = new AffineMatrix(A_0.Get(0), A_0.Get(1), A_0.Get(3), A_0.Get(4), A_0.Get(6), A_0.Get(7)).CreateInverse();
			PointValue[] result = new PointValue[A_1.Length];

			aff_.Apply(A_1, 0, result, 0, A_1.Length);

			return result;
		}
		catch (TransformException ex2)
		{
			throw new CryptoException4(StringTable.Get(-1702970858), ex2);
		}
	}
}
