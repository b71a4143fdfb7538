/*
 * Checks whether a point's coordinates satisfy the curve equation y² = x³ + a·x + b, scaling the
 * sides or coefficients by powers of z for coordinate systems that carry one.
 */
using System;

internal abstract class ExpressionNode : ExpressionBase {

    protected internal override bool IsConstant() {
        return rwx().fgb();
    }

    protected override bool Evaluate() {
        FieldElement x = rxa();
        FieldElement y = rxb();
        FieldElement a = rwu().yft();
        FieldElement b = rwu().yfu();
        FieldElement lhs = y.fgi();
        // Case 0 uses x and y directly. Case 1 checks y²·z = x³ + a·x·z² + b·z³; cases 2 to 4
        // check y² = x³ + a·x·z⁴ + b·z⁶. No scaling is applied when ffz() holds for z, and any
        // other case throws.
        switch (rwv()) {
            case 0:
                break;
            case 1: {
                FieldElement z = rxc()[0];
                if (!z.ffz()) {
                    FieldElement zSquared = z.fgi();
                    FieldElement zCubed = z.fge(zSquared);
                    lhs = lhs.fge(z);
                    a = a.fge(zSquared);
                    b = b.fge(zCubed);
                }
                break;
            }
            case 2:
            case 3:
            case 4: {
                FieldElement z = rxc()[0];
                if (!z.ffz()) {
                    FieldElement zSquared = z.fgi();
                    FieldElement zFourth = zSquared.fgi();
                    FieldElement zSixth = zSquared.fge(zFourth);
                    a = a.fge(zFourth);
                    b = b.fge(zSixth);
                }
                break;
            }
            default:
                throw new InvalidOperationException(StringTable.qdu(-1703173643));
        }
        FieldElement rhs = x.fgi().fgc(a).fge(x).fgc(b);
        return lhs.fgf(rhs);
    }

    public override FieldElement2 Transform(FieldElement2 element) {
        if (element.rxf())
            return this;
        return fgz(element.fhd());
    }
}
