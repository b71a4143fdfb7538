/// <summary>
/// Multiplies a point by a scalar using signed digits, each packing a signed value in the upper 16
/// bits and a doubling count in the lower 16. The digits run from most significant down, each
/// combining the result with the normalized point or its negation, then doubling.
/// </summary>
internal sealed class SignedWindowMultiplier : InterpolatorBase
{
	protected override FieldElement2 MultiplyByScalar(FieldElement2 point, BigNumber k)
	{
		int[] digits = MathUtil.ToSignedDigits(k);
		FieldElement2 positive = point.Normalize();
		FieldElement2 negative = positive.Negate();
		FieldElement2 result = point.GetCurve().GetInfinity();
		int i = digits.Length;
		while ((i = i - 1) >= 0)
		{
			int digit = digits[i];
			int value = digit >> 16;
			int zeroes = digit & 65535;
			result = result.Combine(value < 0 ? negative : positive);
			result = result.DoubleTimes(zeroes);
		}
		return result;
	}
}
