/*
 * Overrides ExpressionBase for points whose coordinates are handled per coordinate code: an
 * equation check, a cofactor-dependent special-case test and coordinate scaling. Most methods read
 * the code from rwu().yfx(), while the scaling overrides use rwv(). Codes a method does not handle
 * either defer to the base class or throw InvalidOperationException. Points for which rxf() holds
 * are returned as they are, and new points are built through the curve's fmk with rxg() carried
 * over.
 */
#pragma warning disable
using System;

internal abstract class CurvePointExpression : ExpressionBase
{
    /// <summary>
    /// For codes 0 and 1, lhs is (y fgc x) fge y and rhs is ((x fgc a) fge x.fgi()) fgc b, and the
    /// two are compared with fgf. Code 1 with a z that fails ffz first combines lhs and a with z,
    /// and b with z3, by fge. Code 6 uses its own formulas, with a separate branch when x.fga()
    /// holds. Any other code throws.
    /// </summary>
    protected override bool EvaluateSumFormula()
    {
        CipherFactory3 curve = rwu();
        FieldElement x = rxa();
        FieldElement y = rxb();
        FieldElement a = curve.yft();
        FieldElement b = curve.yfu();
        FieldElement lhs;
        FieldElement rhs;
        int coord = curve.yfx();
        if (coord == 6)
        {
            FieldElement z = rxc()[0];
            // When zIsOne holds, both code-6 branches skip the z-power terms.
            bool zIsOne = z.ffz();
            if (x.fga())
            {
                lhs = y.fgi();
                rhs = b;
                if (!zIsOne)
                {
                    FieldElement z2 = z.fgi();
                    rhs = rhs.fge(z2);
                }

                return lhs.fgf(rhs);
            }

            FieldElement l = y;
            FieldElement x2 = x.fgi();
            if (zIsOne)
            {
                lhs = l.fgi().fgc(l).fgc(a);
                rhs = x2.fgi().fgc(b);
            }
            else
            {
                FieldElement z2 = z.fgi();
                FieldElement z4 = z2.fgi();
                lhs = l.fgc(z).fgd(l, a, z2);
                rhs = x2.fgd(b, z4);
            }

            lhs = lhs.fge(x2);
            return lhs.fgf(rhs);
        }

        lhs = y.fgc(x).fge(y);
        if (coord != 0)
        {
            if (coord == 1)
            {
                FieldElement z = rxc()[0];
                if (!z.ffz())
                {
                    FieldElement z2 = z.fgi();
                    FieldElement z3 = z.fge(z2);
                    lhs = lhs.fge(z);
                    a = a.fge(z);
                    b = b.fge(z3);
                }
            }
            else
            {
                throw new InvalidOperationException(StringTable.qdu(-1703173643));
            }
        }

        rhs = x.fgc(a).fge(x.fgi()).fgc(b);
        return lhs.fgf(rhs);
    }

    /// <summary>
    /// Chooses the test by comparing yfw() with BigNumber.jim and with jjj(4L); any other value
    /// defers to the base class. In the second branch, a null from jod for x fgc yft() yields
    /// false.
    /// </summary>
    protected override bool IsSpecialCaseDoubling()
    {
        CipherFactory3 curve = rwu();
        BigNumber cofactor = curve.yfw();
        if (BigNumber.jim.Equals((object)cofactor))
        {
            FieldElement x = rxe().rww();
            // The cast through object throws InvalidCastException if the element is not a
            // CurveBase.
            return ((CurveBase)(object)x).fgl() != 0;
        }

        if (BigNumber.jjj(4L).Equals((object)cofactor))
        {
            FieldElement2 normalized = rxe();
            FieldElement x = normalized.rww();
            FieldElement lambda = ((BinaryCurveBase2)curve).jod(x.fgc(curve.yft()));
            if (lambda == null)
            {
                return false;
            }

            FieldElement y = normalized.rwx();
            FieldElement t = x.fge(lambda).fgc(y);
            return ((CurveBase)(object)t).fgl() == 0;
        }

        return base.IsSpecialCaseDoubling();
    }

    /// <summary>
    /// Only codes 5 and 6 from rwv() are handled here; other codes go to the base class. Code 5
    /// keeps rxc(), and code 6 builds a new one-element z array from z fge scale.
    /// </summary>
    public override FieldElement2 ScaleByElement(FieldElement scale)
    {
        if (rxf())
        {
            return (CurvePointExpression)this;
        }

        switch (rwv())
        {
            case 5:
                {
                    FieldElement x = rxa();
                    FieldElement l = rxb();
                    FieldElement x2 = x.fge(scale);
                    FieldElement l2 = l.fgc(x).fgg(scale).fgc(x2);
                    return rwu().fmk(x, l2, rxc(), rxg());
                }

            case 6:
                {
                    FieldElement x = rxa();
                    FieldElement l = rxb();
                    FieldElement z = rxc()[0];
                    FieldElement x2 = x.fge(scale.fgi());
                    FieldElement l2 = l.fgc(x).fgc(x2);
                    FieldElement z2 = z.fge(scale);
                    return rwu().fmk(x, l2, new FieldElement[] { z2 }, rxg());
                }
        }

        return base.ScaleByElement(scale);
    }

    public override FieldElement2 ScaleOperand(FieldElement scale)
    {
        return ScaleByElement(scale);
    }

    /// <summary>
    /// Codes 5 and 6 share one formula. It keeps x, rxc() and rxg() and replaces only the second
    /// coordinate, with ((rxb() fgc x) fge scale) fgc x.
    /// </summary>
    public override FieldElement2 SquareOperand(FieldElement scale)
    {
        if (rxf())
        {
            return (CurvePointExpression)this;
        }

        switch (rwv())
        {
            case 5:
            case 6:
                {
                    FieldElement x = rxa();
                    FieldElement l2 = rxb().fgc(x).fge(scale).fgc(x);
                    return rwu().fmk(x, l2, rxc(), rxg());
                }
        }

        return base.SquareOperand(scale);
    }

    public override FieldElement2 SquareAt(FieldElement scale)
    {
        return SquareOperand(scale);
    }

    /// <summary>
    /// If other.rxf() holds, this point is returned unchanged; otherwise it goes through
    /// ScaleByElement with other.fhd().
    /// </summary>
    public override FieldElement2 AddOperand(FieldElement2 other)
    {
        if (other.rxf())
        {
            return (CurvePointExpression)this;
        }

        return ScaleByElement(other.fhd());
    }

    /// <summary>
    /// Applies fgi to each coordinate: x and y for codes 0 and 5, plus the single z for codes 1 and
    /// 6. Codes 2 to 4 and any other value throw.
    /// </summary>
    public virtual CurvePointExpression CreateDoubled()
    {
        if (rxf())
        {
            return (CurvePointExpression)this;
        }

        CipherFactory3 curve = rwu();
        int coord = curve.yfx();
        FieldElement x = rxa();
        switch (coord)
        {
            case 0:
            case 5:
                {
                    FieldElement y = rxb();
                    FieldElement x2 = x.fgi();
                    FieldElement y2 = y.fgi();
                    return (CurvePointExpression)curve.fmk(x2, y2, rxg());
                }

            case 1:
            case 6:
                {
                    FieldElement y = rxb();
                    FieldElement z = rxc()[0];
                    FieldElement x2 = x.fgi();
                    FieldElement y2 = y.fgi();
                    FieldElement z2 = z.fgi();
                    return (CurvePointExpression)curve.fmk(x2, y2, new FieldElement[] { z2 }, rxg());
                }

            case 2:
            case 3:
            case 4:
                throw new InvalidOperationException(StringTable.qdu(-1703173643));
            default:
                throw new InvalidOperationException(StringTable.qdu(-1703173643));
        }
    }

    /// <summary>
    /// Uses the same dispatch as CreateDoubled, but each coordinate goes through fgc(factor).
    /// </summary>
    public virtual CurvePointExpression CreateScaled(int factor)
    {
        if (rxf())
        {
            return (CurvePointExpression)this;
        }

        CipherFactory3 curve = rwu();
        int coord = curve.yfx();
        FieldElement x = rxa();
        switch (coord)
        {
            case 0:
            case 5:
                {
                    FieldElement y = rxb();
                    FieldElement scaledX = x.fgc(factor);
                    FieldElement scaledY = y.fgc(factor);
                    return (CurvePointExpression)curve.fmk(scaledX, scaledY, rxg());
                }

            case 1:
            case 6:
                {
                    FieldElement y = rxb();
                    FieldElement z = rxc()[0];
                    FieldElement scaledX = x.fgc(factor);
                    FieldElement scaledY = y.fgc(factor);
                    FieldElement scaledZ = z.fgc(factor);
                    return (CurvePointExpression)curve.fmk(scaledX, scaledY, new FieldElement[] { scaledZ }, rxg());
                }

            case 2:
            case 3:
            case 4:
                throw new InvalidOperationException(StringTable.qdu(-1703173643));
            default:
                throw new InvalidOperationException(StringTable.qdu(-1703173643));
        }
    }
}
