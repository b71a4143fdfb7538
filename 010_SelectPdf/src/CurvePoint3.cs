internal sealed partial class CurvePoint3 : ExpressionNode
{
	/// <summary>
	/// Builds a point from this point's affine coordinates, passing a null curve.
	/// </summary>
	protected override FieldElement2 CreateBlank()
	{
		return new CurvePoint3(null, GetAffineX(), GetAffineY());
	}

	public override FieldElement2 Add(FieldElement2 other)
	{
		if (IsInfinity())
		{
			return other;
		}
		if (other.IsInfinity())
		{
			return this;
		}
		// This is a reference check, so an equal point held in another object is not caught here;
		// it reaches the h and r test below and is doubled there.
		if (this == other)
		{
			return Twice();
		}
		CipherFactory3 curve = GetCurve();
		BinaryFieldElement x1 = (BinaryFieldElement)GetRawX();
		BinaryFieldElement y1 = (BinaryFieldElement)GetRawY();
		BinaryFieldElement x2 = (BinaryFieldElement)other.GetRawX();
		BinaryFieldElement y2 = (BinaryFieldElement)other.GetRawY();
		BinaryFieldElement z1 = (BinaryFieldElement)GetRawZCoords()[0];
		BinaryFieldElement z2 = (BinaryFieldElement)other.GetRawZCoords()[0];
		// Each field value is twelve 32-bit words, and double-width products take 24. The four
		// scratch buffers are reused later once their first contents are no longer needed.
		uint[] wide1 = BigIntMath.Create(24);
		uint[] wide2 = BigIntMath.Create(24);
		uint[] temp1 = BigIntMath.Create(12);
		uint[] temp2 = BigIntMath.Create(12);
		bool z1IsOne = z1.IsOne();
		uint[] u2;
		uint[] s2;
		// With projective z, x = X/Z² and y = Y/Z³. Bringing the other point onto this point's z
		// gives u2 = x2·z1² and s2 = y2·z1³, and when z1 is one the raw words already are those
		// values.
		if (z1IsOne)
		{
			u2 = x2.Words;
			s2 = y2.Words;
		}
		else
		{
			s2 = temp1;
			FieldMath.Square(z1.Words, s2);
			u2 = wide2;
			FieldMath.Multiply(s2, x2.Words, u2);
			FieldMath.Multiply(s2, z1.Words, s2);
			FieldMath.Multiply(s2, y2.Words, s2);
		}
		bool z2IsOne = z2.IsOne();
		uint[] u1;
		uint[] s1;
		if (z2IsOne)
		{
			u1 = x1.Words;
			s1 = y1.Words;
		}
		else
		{
			s1 = temp2;
			FieldMath.Square(z2.Words, s1);
			u1 = wide1;
			FieldMath.Multiply(s1, x1.Words, u1);
			FieldMath.Multiply(s1, z2.Words, s1);
			FieldMath.Multiply(s1, y1.Words, s1);
		}
		uint[] h = BigIntMath.Create(12);
		FieldMath.Subtract(u1, u2, h);
		uint[] r = BigIntMath.Create(12);
		FieldMath.Subtract(s1, s2, r);
		// When h is zero the x coordinates match. If r is also zero the points are equal and get
		// doubled; otherwise they are each other's negatives and the sum is infinity.
		if (BigIntMath.IsZero(12, h))
		{
			if (BigIntMath.IsZero(12, r))
			{
				return Twice();
			}
			return curve.GetInfinity();
		}
		// temp1 is free here because s2 is no longer read once r exists; v and hSquared share that
		// buffer, so the multiply runs in place.
		uint[] hSquared = temp1;
		FieldMath.Square(h, hSquared);
		uint[] g = BigIntMath.Create(12);
		FieldMath.Multiply(hSquared, h, g);
		uint[] v = temp1;
		FieldMath.Multiply(hSquared, u1, v);
		FieldMath.Subtract(g, g);
		// wide1 now holds s1 times g in double width and stays unreduced until y3 is finished. u1,
		// which earlier used wide1, is not read after this.
		BinaryFieldMath.Multiply(s1, g, wide1);
		FieldMath.Add(BigIntMath.AddBothTo(12, v, v, g), g);
		// x3 takes temp2 only after s1, which lived there, has been used for the last time.
		BinaryFieldElement x3 = new BinaryFieldElement(temp2);
		FieldMath.Square(r, x3.Words);
		FieldMath.Subtract(x3.Words, g, x3.Words);
		BinaryFieldElement y3 = new BinaryFieldElement(g);
		FieldMath.Subtract(v, x3.Words, y3.Words);
		BinaryFieldMath.Multiply(y3.Words, r, wide2);
		FieldMath.AddExt(wide1, wide2, wide1);
		FieldMath.Reduce(wide1, y3.Words);
		// The new z is h·z1·z2, and any factor equal to one is skipped.
		BinaryFieldElement z3 = new BinaryFieldElement(h);
		if (!z1IsOne)
		{
			FieldMath.Multiply(z3.Words, z1.Words, z3.Words);
		}
		if (!z2IsOne)
		{
			FieldMath.Multiply(z3.Words, z2.Words, z3.Words);
		}
		FieldElement[] zs = new FieldElement[1] { z3 };
		return new CurvePoint3(curve, x3, y3, zs, IsCompressed());
	}

	public override FieldElement2 Twice()
	{
		if (IsInfinity())
		{
			return this;
		}
		CipherFactory3 curve = GetCurve();
		BinaryFieldElement y1 = (BinaryFieldElement)GetRawY();
		// A zero y makes the tangent vertical, so doubling gives infinity.
		if (y1.IsZero())
		{
			return curve.GetInfinity();
		}
		BinaryFieldElement x1 = (BinaryFieldElement)GetRawX();
		BinaryFieldElement z1 = (BinaryFieldElement)GetRawZCoords()[0];
		uint[] t1 = BigIntMath.Create(12);
		uint[] t2 = BigIntMath.Create(12);
		uint[] y1Squared = BigIntMath.Create(12);
		FieldMath.Square(y1.Words, y1Squared);
		uint[] t = BigIntMath.Create(12);
		FieldMath.Square(y1Squared, t);
		bool z1IsOne = z1.IsOne();
		uint[] z1Squared = z1.Words;
		if (!z1IsOne)
		{
			z1Squared = t2;
			FieldMath.Square(z1.Words, z1Squared);
		}
		FieldMath.Subtract(x1.Words, z1Squared, t1);
		uint[] m = t2;
		FieldMath.Add(x1.Words, z1Squared, m);
		FieldMath.Multiply(m, t1, m);
		FieldMath.Add(BigIntMath.AddBothTo(12, m, m, m), m);
		uint[] s = y1Squared;
		FieldMath.Multiply(y1Squared, x1.Words, s);
		// s becomes four times y1²·x1, shifted up by 2 bits, and the bits shifted out are added
		// back through the field reduction.
		FieldMath.Add(BigIntMath.ShiftUpBits(12, s, 2, 0u), s);
		FieldMath.Add(BigIntMath.AddBothTo(12, t, 3, 0u, t1), t1);
		BinaryFieldElement x3 = new BinaryFieldElement(t);
		FieldMath.Square(m, x3.Words);
		FieldMath.Subtract(x3.Words, s, x3.Words);
		FieldMath.Subtract(x3.Words, s, x3.Words);
		BinaryFieldElement y3 = new BinaryFieldElement(s);
		FieldMath.Subtract(s, x3.Words, y3.Words);
		FieldMath.Multiply(y3.Words, m, y3.Words);
		FieldMath.Subtract(y3.Words, t1, y3.Words);
		// The new z is 2·y1·z1.
		BinaryFieldElement z3 = new BinaryFieldElement(m);
		FieldMath.Twice(y1.Words, z3.Words);
		if (!z1IsOne)
		{
			FieldMath.Multiply(z3.Words, z1.Words, z3.Words);
		}
		return new CurvePoint3(curve, x3, y3, new FieldElement[1] { z3 }, IsCompressed());
	}

	/// <summary>
	/// Returns twice this point plus other. If y is zero, doubling gives infinity, so the result is
	/// just other.
	/// </summary>
	public override FieldElement2 Combine(FieldElement2 other)
	{
		if (this == other)
		{
			return Triple();
		}
		if (IsInfinity())
		{
			return other;
		}
		if (other.IsInfinity())
		{
			return Twice();
		}
		if (GetRawY().IsZero())
		{
			return other;
		}
		return Twice().Add(other);
	}

	public override FieldElement2 Triple()
	{
		// If y is zero, twice this point is infinity, so three times it equals the point itself.
		if (IsInfinity() || GetRawY().IsZero())
		{
			return this;
		}
		return Twice().Add(this);
	}

	public override FieldElement2 Negate()
	{
		if (IsInfinity())
		{
			return this;
		}
		// Negation flips only y and keeps x, the z coordinates and the compression flag.
		return new CurvePoint3(GetCurve(), GetRawX(), GetRawY().Negate(), GetRawZCoords(), IsCompressed());
	}
}
