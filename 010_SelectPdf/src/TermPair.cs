internal sealed partial class TermPair : CurvePointExpression
{
    /// <summary>
    /// Builds a new point from this point's affine coordinates, passing a null curve reference to
    /// the constructor.
    /// </summary>
    protected override FieldElement2 CreateIdentity()
    {
        CipherFactory3 curve = null;
        return new TermPair(curve, GetAffineX(), GetAffineY());
    }

    /// <summary>
    /// With X zero, or at infinity, the raw second coordinate is returned as is. Otherwise y is
    /// rebuilt as (L + X)·X, divided once by Z unless Z is one.
    /// </summary>
    public override FieldElement GetFirstTerm()
    {
        FieldElement x = GetRawX();
        FieldElement lambda = GetRawY();
        if (IsInfinity() || x.IsZero())
        {
            return lambda;
        }
        FieldElement y = lambda.Add(x).Multiply(x);
        FieldElement z = GetRawZ()[0];
        if (!z.IsOne())
        {
            y = y.Divide(z);
        }
        return y;
    }

    protected internal override bool IsSingular()
    {
        FieldElement x = GetRawX();
        if (x.IsZero())
        {
            return false;
        }
        // Returns whether bit zero of the raw L differs from bit zero of X; a zero X always gives
        // false.
        return GetRawY().TestBitZero() != x.TestBitZero();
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
        CipherFactory3 curve = GetCurve();
        FieldElement x1 = GetRawX();
        FieldElement x2 = other.GetRawX();
        // When this point has zero X, the operands are swapped so the zero-X case below sees it as
        // other; two zero-X points give infinity.
        if (x1.IsZero())
        {
            if (x2.IsZero())
            {
                return curve.GetInfinity();
            }
            return other.Add(this);
        }
        FieldElement l1 = GetRawY();
        FieldElement z1 = GetRawZ()[0];
        FieldElement l2 = other.GetRawY();
        FieldElement z2 = other.GetRawZ()[0];

        // Each point's X and L are scaled by the other point's Z so both sides share a
        // denominator; a Z of one skips the multiplication.
        bool z1IsOne = z1.IsOne();
        FieldElement u2 = x2;
        FieldElement s2 = l2;
        if (!z1IsOne)
        {
            u2 = u2.Multiply(z1);
            s2 = s2.Multiply(z1);
        }

        bool z2IsOne = z2.IsOne();
        FieldElement u1 = x1;
        FieldElement s1 = l1;
        if (!z2IsOne)
        {
            u1 = u1.Multiply(z2);
            s1 = s1.Multiply(z2);
        }

        FieldElement a = s1.Add(s2);
        FieldElement b = u1.Add(u2);
        // Binary-field addition is XOR, so a zero b means the scaled X values match. If a is also
        // zero the points are the same and go to Reciprocal; otherwise the result is infinity.
        if (b.IsZero())
        {
            if (a.IsZero())
            {
                return Reciprocal();
            }
            return curve.GetInfinity();
        }

        FieldElement x3, l3, z3;
        // Here other has zero X and its raw second coordinate is used as y. This point is
        // normalized for an affine chord formula, and the result is turned back into L form as
        // y3/x3 + x3 with Z one.
        if (x2.IsZero())
        {
            FieldElement2 normalized = Normalize();
            x1 = normalized.GetX();
            FieldElement y1 = normalized.GetFirstTerm();
            FieldElement y2 = l2;
            FieldElement slope = y1.Add(y2).Divide(x1);
            x3 = slope.Square().Add(slope).Add(x1);
            if (x3.IsZero())
            {
                return new TermPair(curve, x3, curve.GetB(), IsCompressed());
            }
            FieldElement y3 = slope.Multiply(x1.Add(x3)).Add(x3).Add(y1);
            l3 = y3.Divide(x3).Add(x3);
            z3 = curve.FromBigNumber(BigNumber.One);
        }
        else
        {
            // From here b holds (u1 + u2)², which both l3 and z3 below use.
            b = b.Square();
            FieldElement au1 = a.Multiply(u1);
            FieldElement au2 = a.Multiply(u2);
            x3 = au1.Multiply(au2);
            if (x3.IsZero())
            {
                return new TermPair(curve, x3, curve.GetB(), IsCompressed());
            }
            FieldElement abz2 = a.Multiply(b);
            if (!z2IsOne)
            {
                abz2 = abz2.Multiply(z2);
            }
            l3 = au2.Add(b).SquarePlusProduct(abz2, l1.Add(z1));
            z3 = abz2;
            if (!z1IsOne)
            {
                z3 = z3.Multiply(z1);
            }
        }
        return new TermPair(curve, x3, l3, new FieldElement[] { z3 }, IsCompressed());
    }

    /// <summary>
    /// Returns this at infinity and infinity for a zero X; otherwise X, L and Z all come from one
    /// intermediate t.
    /// </summary>
    public override FieldElement2 Reciprocal()
    {
        if (IsInfinity())
        {
            return this;
        }
        CipherFactory3 curve = GetCurve();
        FieldElement x1 = GetRawX();
        if (x1.IsZero())
        {
            return curve.GetInfinity();
        }
        FieldElement l1 = GetRawY();
        FieldElement z1 = GetRawZ()[0];
        bool z1IsOne = z1.IsOne();
        FieldElement z1Sq = z1IsOne ? z1 : z1.Square();
        FieldElement t;
        if (z1IsOne)
        {
            // With Z one, (L + Z)·L reduces to L² + L, so both branches compute the same t.
            t = l1.Square().Add(l1);
        }
        else
        {
            t = l1.Add(z1).Multiply(l1);
        }
        if (t.IsZero())
        {
            return new TermPair(curve, t, curve.GetB(), IsCompressed());
        }
        // With Z one, z1Sq, z1Pow4 and z3 collapse to 1, 1 and t, so x3 = t² and z3 = t.
        FieldElement x3 = t.Square();
        FieldElement z3 = z1IsOne ? t : t.Multiply(z1Sq);
        FieldElement sum = l1.Add(x1).Square();
        FieldElement z1Pow4 = z1IsOne ? z1 : z1Sq.Square();
        FieldElement l3 = sum.Add(t).Add(z1Sq).Multiply(sum).Add(z1Pow4).Add(x3).Add(z3);
        return new TermPair(curve, x3, l3, new FieldElement[] { z3 }, IsCompressed());
    }

    /// <summary>
    /// Early returns handle infinity on either side and a zero-X this; other cases either fall back
    /// to Reciprocal().Add(other) or use one combined formula.
    /// </summary>
    public override FieldElement2 Multiply(FieldElement2 other)
    {
        if (IsInfinity())
        {
            return other;
        }
        if (other.IsInfinity())
        {
            return Reciprocal();
        }
        CipherFactory3 curve = GetCurve();
        FieldElement x1 = GetRawX();
        if (x1.IsZero())
        {
            return other;
        }
        FieldElement x2 = other.GetRawX();
        FieldElement z2 = other.GetRawZ()[0];
        // The combined formula needs other to have a nonzero X and a Z of one; every other case
        // takes the two-step path.
        if (x2.IsZero() || !z2.IsOne())
        {
            return Reciprocal().Add(other);
        }
        FieldElement l1 = GetRawY();
        FieldElement z1 = GetRawZ()[0];
        FieldElement l2 = other.GetRawY();

        FieldElement x1Sq = x1.Square();
        FieldElement l1Sq = l1.Square();
        FieldElement z1Sq = z1.Square();
        FieldElement l1z1 = l1.Multiply(z1);
        FieldElement t = l1Sq.Add(l1z1);
        FieldElement l2PlusOne = l2.AddOne();
        FieldElement a = l2PlusOne.Multiply(z1Sq).Add(l1Sq).MultiplyPlusProduct(t, x1Sq, z1Sq);
        FieldElement x2z1Sq = x2.Multiply(z1Sq);
        FieldElement b = x2z1Sq.Add(t).Square();

        // As in Add, a zero b means matching X values: if a is also zero, other.Reciprocal() is
        // returned, otherwise infinity.
        if (b.IsZero())
        {
            if (a.IsZero())
            {
                return other.Reciprocal();
            }
            return curve.GetInfinity();
        }
        if (a.IsZero())
        {
            return new TermPair(curve, a, curve.GetB(), IsCompressed());
        }
        FieldElement x3 = a.Square().Multiply(x2z1Sq);
        FieldElement z3 = a.Multiply(b).Multiply(z1Sq);
        FieldElement l3 = a.Add(b).Square().MultiplyPlusProduct(t, l2PlusOne, z3);
        return new TermPair(curve, x3, l3, new FieldElement[] { z3 }, IsCompressed());
    }

    /// <summary>
    /// Keeps X and Z and replaces L with L + Z; infinity and zero-X points are returned unchanged.
    /// </summary>
    public override FieldElement2 Square()
    {
        if (IsInfinity())
        {
            return this;
        }
        FieldElement x = GetRawX();
        if (x.IsZero())
        {
            return this;
        }
        FieldElement l = GetRawY();
        FieldElement z = GetRawZ()[0];
        return new TermPair(GetCurve(), x, l.Add(z), new FieldElement[] { z }, IsCompressed());
    }
}
