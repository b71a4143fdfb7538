internal sealed partial class CurvePoint : CurvePointExpression
{
    protected override FieldElement2 Clone()
    {
        // The curve passed is null, so the copy keeps the coordinates from rww and rwx but holds
        // no curve reference.
        CipherFactory3 curve = null;
        return new CurvePoint(curve, rww(), rwx());
    }
    public override FieldElement Doubled()
    {
        FieldElement x = rxa();
        FieldElement y = rxb();
        // When rxf holds or X passes fga, the stored second coordinate is returned as it is.
        // Otherwise it is combined with X by fgc, multiplied by X with fge, and passed through fgg
        // with Z only when ffz does not hold for Z.
        if (rxf() || x.fga())
        {
            return y;
        }
        FieldElement result = y.fgc(x).fge(x);
        FieldElement z = rxc()[0];
        if (!z.ffz())
        {
            result = result.fgg(z);
        }
        return result;
    }
    protected internal override bool IsDistinct()
    {
        FieldElement x = rxa(); if (x.fga()) {return false; }
        // An X that passes fga gives false before the fgb comparison is made.
        return !(rxb().fgb() == x.fgb());
    }
    public override FieldElement2 Add(FieldElement2 other)
    {
        if (rxf())  {return other; }
        if (other.rxf()) {return this; }
        // If this X passes fga the work is handed to other.Add(this), and if both pass, the
        // curve's fml is returned. Each side's coordinates are scaled by the other's Z, skipped
        // when ffz holds for that Z. Equal scaled X and Y fall through to Double(), and equal X
        // alone gives fml. When the other X passes fga, the branch built on rxe sets Z from
        // fmk(BigNumber.jil). A resulting X that passes fga is returned with yfu().fgn() as its
        // second coordinate.
        FieldElement resultX; CipherFactory3 curve = rwu();FieldElement x1 = rxa();FieldElement z1, xDelta, z2, x2Scaled, x1Scaled, yDelta, resultZ, zProduct;FieldElement x2 = other.rxa();if (x1.fga()) { if (x2.fga()) { return curve.fml(); } return other.Add(this); }FieldElement y2Scaled, y1Scaled, lambda;FieldElement y1 = rxb();z1 = rxc()[0];FieldElement y2 = other.rxb();z2 = other.rxc()[0];bool z1IsOne = z1.ffz();x2Scaled = x2;y2Scaled = y2; if (!z1IsOne) { x2Scaled = x2Scaled.fge(z1);y2Scaled = y2Scaled.fge(z1);}bool z2IsOne = z2.ffz();x1Scaled = x1;y1Scaled = y1;if (!z2IsOne) { x1Scaled = x1Scaled.fge(z2);y1Scaled = y1Scaled.fge(z2);}yDelta = y1Scaled.fgc(y2Scaled);xDelta = x1Scaled.fgc(x2Scaled);if (xDelta.fga()) { if (yDelta.fga()) { return Double(); } return curve.fml(); }FieldElement resultL, pointY, term;if (x2.fga()) { FieldElement2 basePoint = rxe();x1 = basePoint.rwy();pointY = basePoint.Doubled();FieldElement otherY = y2;lambda = pointY.fgc(otherY).fgg(x1);resultX = lambda.fgi().fgc(lambda).fgc(x1).fgc(curve.yft());if (resultX.fga()) { return new CurvePoint(curve, resultX, curve.yfu().fgn(), rxg());}resultL = lambda.fge(x1.fgc(resultX)).fgc(resultX).fgc(pointY).fgg(resultX).fgc(resultX);resultZ = curve.fmk(BigNumber.jil);} else { xDelta = xDelta.fgi();FieldElement product = yDelta.fge(x1Scaled);term = yDelta.fge(x2Scaled);resultX = product.fge(term);if (resultX.fga()) { return new CurvePoint(curve, resultX, curve.yfu().fgn(), rxg());}zProduct = yDelta.fge(xDelta); if (!z2IsOne) {  zProduct = zProduct.fge(z2); }resultL = term.fgc(xDelta).fgd(zProduct, y1.fgc(z1));resultZ = zProduct; if (!z1IsOne) { resultZ = resultZ.fge(z1); } }return new CurvePoint(curve, resultX, resultL, new FieldElement[]{resultZ}, rxg());
    }
    public override FieldElement2 Double()
    {
        // A Z for which ffz holds lets every multiplication by Z or its square be skipped. When t
        // passes fga, the point is built from t and yfu().fgn() alone.
        if (rxf()) {return this; }FieldElement t;CipherFactory3 curve = rwu();FieldElement z;bool zIsOne;FieldElement x = rxa();if (x.fga()) { return curve.fml(); }FieldElement y = rxb();z = rxc()[0];zIsOne = z.ffz();FieldElement yz = zIsOne ? y : y.fge(z);FieldElement zSquared = zIsOne ? z : z.fgi();FieldElement a = curve.yft();FieldElement resultX, resultZ;FieldElement aTerm = zIsOne ? a : a.fge(zSquared);t = y.fgi().fgc(yz).fgc(aTerm);if (t.fga()) { return new CurvePoint(curve, t, curve.yfu().fgn(), rxg());}resultX = t.fgi();resultZ = zIsOne ? t : t.fge(zSquared);FieldElement resultL = (zIsOne ? x : x.fge(z)).fgd(t, yz).fgc(resultX).fgc(resultZ); return new CurvePoint(curve, resultX, resultL, new FieldElement[]{resultZ}, rxg());
    }
    public override FieldElement2 AddAffine(FieldElement2 other)
    {
        // Computes from Double of this combined with other. If the other X passes fga, or ffz
        // fails for the other Z, it falls back to Double().Add(other), so the direct formula runs
        // only when the other Z satisfies ffz. A b passing fga gives other.Double() when a passes
        // too, and fml otherwise.
        if (rxf())  {return other; }if (other.rxf()) {return Double(); }CipherFactory3 curve = rwu();FieldElement a, zSquared, t, b;FieldElement x1 = rxa();if (x1.fga()) { return other; }FieldElement x2 = other.rxa();FieldElement z1, l1Squared, l2Term, x2z, resultZ;FieldElement z2 = other.rxc()[0];if (x2.fga() || !z2.ffz()) { return Double().Add(other); }FieldElement l1 = rxb();z1 = rxc()[0];FieldElement l2 = other.rxb();FieldElement x1Squared = x1.fgi();l1Squared = l1.fgi();zSquared = z1.fgi();FieldElement l1z = l1.fge(z1);t = curve.yft().fge(zSquared).fgc(l1Squared).fgc(l1z);l2Term = l2.fgf();a = curve.yft().fgc(l2Term).fge(zSquared).fgc(l1Squared).fgd(t, x1Squared, zSquared);x2z = x2.fge(zSquared);b = x2z.fgc(t).fgi();if (b.fga()) { if (a.fga()) { return other.Double(); } return curve.fml(); }if (a.fga()) { return new CurvePoint(curve, a, curve.yfu().fgn(), rxg());}FieldElement resultX = a.fgi().fge(x2z);resultZ = a.fge(b).fge(zSquared);FieldElement resultL = a.fgc(b).fgi().fgd(t, l2Term, resultZ); return new CurvePoint(curve, resultX, resultL, new FieldElement[]{resultZ}, rxg());
    }
    public override FieldElement2 Negate()
    {
        // X and Z are kept, and only the second coordinate is combined with Z by fgc; points where
        // rxf holds or whose X passes fga are returned unchanged.
        if (rxf()) { return this; } FieldElement x = rxa(); if (x.fga()) { return this; }FieldElement l = rxb();FieldElement z = rxc()[0];return new CurvePoint(rwu(), x, l.fgc(z), new FieldElement[]{z}, rxg());
    }
}
