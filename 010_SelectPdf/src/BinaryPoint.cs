internal sealed partial class BinaryPoint : ExpressionNode
{
	protected override FieldElement2 CreateBlank()
	{
		CipherFactory3 curve = null;
		return new BinaryPoint(curve, GetRawX(), GetRawY());
	}

	/// <summary>
	/// Adds in Jacobian coordinates over the 521-bit prime field, each element held in 17 32-bit
	/// words; cross-scaling is skipped for a Z equal to one.
	/// </summary>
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
		// This is a reference test only; equal points held in different objects are caught later
		// when H and R are both zero.
		if (this == other)
		{
			return Double();
		}
		CipherFactory3 curve = GetCurve();
		BinaryFieldElement2 x1 = (BinaryFieldElement2)GetX();
		BinaryFieldElement2 y1 = (BinaryFieldElement2)GetY();
		BinaryFieldElement2 x2 = (BinaryFieldElement2)other.GetX();
		BinaryFieldElement2 y2 = (BinaryFieldElement2)other.GetY();
		BinaryFieldElement2 z1 = (BinaryFieldElement2)GetZs()[0];
		BinaryFieldElement2 z2 = (BinaryFieldElement2)other.GetZs()[0];
		uint[] t1 = BigIntMath.Create(17);
		uint[] t2 = BigIntMath.Create(17);
		uint[] t3 = BigIntMath.Create(17);
		uint[] t4 = BigIntMath.Create(17);
		bool z1IsOne = z1.IsOne();
		uint[] u2;
		uint[] s2;
		// When Z1 is not one, U2 = X2·Z1² and S2 = Y2·Z1³; U1 and S1 are built the same way from
		// Z2.
		if (z1IsOne)
		{
			u2 = x2.Words;
			s2 = y2.Words;
		}
		else
		{
			s2 = t3;
			P521FieldOps.ModSquare(z1.Words, s2);
			u2 = t2;
			P521FieldOps.ModMultiply(s2, x2.Words, u2);
			P521FieldOps.ModMultiply(s2, z1.Words, s2);
			P521FieldOps.ModMultiply(s2, y2.Words, s2);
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
			s1 = t4;
			P521FieldOps.ModSquare(z2.Words, s1);
			u1 = t1;
			P521FieldOps.ModMultiply(s1, x1.Words, u1);
			P521FieldOps.ModMultiply(s1, z2.Words, s1);
			P521FieldOps.ModMultiply(s1, y1.Words, s1);
		}
		uint[] h = BigIntMath.Create(17);
		// H = U1 − U2 and R = S1 − S2.
		P521FieldOps.ModSubtract(u1, u2, h);
		uint[] r = t2;
		P521FieldOps.ModSubtract(s1, s2, r);
		// A zero H means equal x: with a zero R too the points are equal and doubled, otherwise
		// they are opposite and the sum is infinity.
		if (BigIntMath.IsZero(17, h))
		{
			if (BigIntMath.IsZero(17, r))
			{
				return Double();
			}
			return curve.GetInfinity();
		}
		// t3 and t2 are reused once S2 and U2 are consumed, so the order of these steps matters.
		uint[] hSquared = t3;
		P521FieldOps.ModSquare(h, hSquared);
		uint[] g = BigIntMath.Create(17);
		P521FieldOps.ModMultiply(hSquared, h, g);
		uint[] v = t3;
		P521FieldOps.ModMultiply(hSquared, u1, v);
		P521FieldOps.ModMultiply(s1, g, t1);
		// X3 = R² + G − 2V, where G = H³ and V = H²·U1; t1 holds S1·G.
		BinaryFieldElement2 x3 = new BinaryFieldElement2(t4);
		P521FieldOps.ModSquare(r, x3.Words);
		P521FieldOps.ModAdd(x3.Words, g, x3.Words);
		P521FieldOps.ModSubtract(x3.Words, v, x3.Words);
		P521FieldOps.ModSubtract(x3.Words, v, x3.Words);
		// Y3 = R·(V − X3) − S1·G.
		BinaryFieldElement2 y3 = new BinaryFieldElement2(g);
		P521FieldOps.ModSubtract(v, x3.Words, y3.Words);
		P521FieldOps.ModMultiply(y3.Words, r, t2);
		P521FieldOps.ModSubtract(t2, t1, y3.Words);
		// Z3 = H·Z1·Z2, multiplying only the factors that are not one.
		BinaryFieldElement2 z3 = new BinaryFieldElement2(h);
		if (!z1IsOne)
		{
			P521FieldOps.ModMultiply(z3.Words, z1.Words, z3.Words);
		}
		if (!z2IsOne)
		{
			P521FieldOps.ModMultiply(z3.Words, z2.Words, z3.Words);
		}
		FieldElement[] zs = new FieldElement[]
		{
			z3
		};
		return new BinaryPoint(curve, x3, y3, zs, IsCompressed());
	}

	public override FieldElement2 Double()
	{
		if (IsInfinity())
		{
			return this;
		}
		CipherFactory3 curve = GetCurve();
		BinaryFieldElement2 y1 = (BinaryFieldElement2)GetY();
		// A zero Y doubles to infinity.
		if (y1.IsZero())
		{
			return curve.GetInfinity();
		}
		BinaryFieldElement2 x1 = (BinaryFieldElement2)GetX();
		BinaryFieldElement2 z1 = (BinaryFieldElement2)GetZs()[0];
		uint[] t1 = BigIntMath.Create(17);
		uint[] t2 = BigIntMath.Create(17);
		uint[] y1Squared = BigIntMath.Create(17);
		P521FieldOps.ModSquare(y1.Words, y1Squared);
		uint[] t = BigIntMath.Create(17);
		P521FieldOps.ModSquare(y1Squared, t);
		bool z1IsOne = z1.IsOne();
		uint[] z1Squared = z1.Words;
		if (!z1IsOne)
		{
			z1Squared = t2;
			P521FieldOps.ModSquare(z1.Words, z1Squared);
		}
		// M comes from (X1 + Z1²)(X1 − Z1²), widened by BigIntMath.Add and folded back with
		// ReduceTopBits.
		P521FieldOps.ModSubtract(x1.Words, z1Squared, t1);
		uint[] m = t2;
		P521FieldOps.ModAdd(x1.Words, z1Squared, m);
		P521FieldOps.ModMultiply(m, t1, m);
		BigIntMath.Add(17, m, m, m);
		P521FieldOps.ReduceTopBits(m);
		uint[] s = y1Squared;
		P521FieldOps.ModMultiply(y1Squared, x1.Words, s);
		// The two-bit shift gives S = 4·X1·Y1², and the three-bit shift gives t1 = 8·Y1⁴;
		// ReduceTopBits folds the bits pushed above the field size.
		BigIntMath.ShiftLeft(17, s, 2, 0u);
		P521FieldOps.ReduceTopBits(s);
		BigIntMath.ShiftLeftTo(17, t, 3, 0u, t1);
		P521FieldOps.ReduceTopBits(t1);
		// X3 = M² − 2S, Y3 = M·(S − X3) − 8·Y1⁴, and Z3 = 2·Y1·Z1.
		BinaryFieldElement2 x3 = new BinaryFieldElement2(t);
		P521FieldOps.ModSquare(m, x3.Words);
		P521FieldOps.ModSubtract(x3.Words, s, x3.Words);
		P521FieldOps.ModSubtract(x3.Words, s, x3.Words);
		BinaryFieldElement2 y3 = new BinaryFieldElement2(s);
		P521FieldOps.ModSubtract(s, x3.Words, y3.Words);
		P521FieldOps.ModMultiply(y3.Words, m, y3.Words);
		P521FieldOps.ModSubtract(y3.Words, t1, y3.Words);
		BinaryFieldElement2 z3 = new BinaryFieldElement2(m);
		P521FieldOps.ModDouble(y1.Words, z3.Words);
		if (!z1IsOne)
		{
			P521FieldOps.ModMultiply(z3.Words, z1.Words, z3.Words);
		}
		return new BinaryPoint(curve, x3, y3, new FieldElement[]
		{
			z3
		}, IsCompressed());
	}

	/// <summary>
	/// Returns 2·this + other through Double().Add(other); the early cases cover infinity on either
	/// side and a zero Y, whose double would be infinity.
	/// </summary>
	public override FieldElement2 Combine(FieldElement2 other)
	{
		if (this == other)
		{
			return Negate();
		}
		if (IsInfinity())
		{
			return other;
		}
		if (other.IsInfinity())
		{
			return Double();
		}
		if (GetY().IsZero())
		{
			return other;
		}
		return Double().Add(other);
	}

	/// <summary>
	/// Computes 2·P + P through Double().Add(this); infinity and zero-Y points are returned
	/// unchanged.
	/// </summary>
	public override FieldElement2 Negate()
	{
		if (IsInfinity() || GetY().IsZero())
		{
			return this;
		}
		return Double().Add(this);
	}

	/// <summary>
	/// Builds the point with Y negated and X and Z unchanged, which in Jacobian form is the
	/// additive inverse.
	/// </summary>
	public override FieldElement2 Copy()
	{
		if (IsInfinity())
		{
			return this;
		}
		return new BinaryPoint(GetCurve(), GetX(), GetY().Negate(), GetZs(), IsCompressed());
	}
}
