/// <summary>
/// Turns queued integers into path segments: leading pairs become straight lines and the final six
/// become one curve.
/// </summary>
internal sealed class AnnotationCommand : PathBuilder2
{
	public override void Draw(ContentInterpreter a)
	{
		ObjectDeque bay5 = a.Pending();
		// Ten queued values give two lines, then the curve.
		while (bay5.GetCount() > 6)
		{
			PathBuilder2.AddLine(a, bay5.PopFirstInt(), bay5.PopFirstInt());
		}
		int num = bay5.PopFirstInt();
		int num2 = bay5.PopFirstInt();
		int num3 = bay5.PopFirstInt();
		int num4 = bay5.PopFirstInt();
		int num5 = bay5.PopFirstInt();
		int num6 = bay5.PopFirstInt();
		PathBuilder2.AddCurve(a, num, num2, num3, num4, num5, num6);
		bay5.Clear();
	}
}
