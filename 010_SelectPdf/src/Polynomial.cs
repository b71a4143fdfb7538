internal sealed partial class Polynomial : CurvePointExpression {
      protected override FieldElement2 Copy() {
            CipherFactory3 curve = null;
            return new Polynomial(curve, rww(), rwx());
      }
      /// <summary>
      /// When rxf() or x.fga() holds, l is returned unchanged. Otherwise y starts as
      /// l.fgc(x).fge(x), and fgg(z) is applied only when the single z entry fails ffz().
      /// </summary>
      public override FieldElement Residue() {
            FieldElement x = rxa();
            FieldElement l = rxb();
            if (rxf() || x.fga()) {
                  return l;
            }
            FieldElement y = l.fgc(x).fge(x);
            FieldElement z = rxc()[0];
            if (!z.ffz()) {
                  y = y.fgg(z);
            }
            return y;
      }
      /// <summary>
      /// False whenever x.fga() holds; otherwise true only when the fgb() results of l and x
      /// differ.
      /// </summary>
      protected internal override bool IsNonTrivial() {
            FieldElement x = rxa();
            if (x.fga())
                  return false;
            return !(rxb().fgb() == x.fgb());
      }
      /// <summary>
      /// If either operand has rxf() set, the result is the other one. When this x passes fga() the
      /// roles swap so that other.Add handles it, and if both x values pass fga() the result is
      /// curve.fml().
      /// </summary>
      public override FieldElement2 Add(FieldElement2 other) {
            if (rxf())
                  return other;
            if (other.rxf())
                  return this;
            FieldElement x3;
            CipherFactory3 curve = rwu();
            FieldElement x1 = rxa();
            FieldElement x2 = other.rxa();
            if (x1.fga()) {
                  if (x2.fga()) {
                        return curve.fml();
                  }
                  return other.Add(this);
            }
            FieldElement l1 = rxb();
            FieldElement z1 = rxc()[0];
            FieldElement l2 = other.rxb();
            FieldElement z2 = other.rxc()[0];
            bool z1IsOne = z1.ffz();
            // Each side's x and l are multiplied by the other side's z, skipping the product when
            // that z passes ffz(). This lets u1 be set against u2 and s1 against s2 through fgc.
            FieldElement u2 = x2, s2 = l2;
            if (!z1IsOne) {
                  u2 = u2.fge(z1);
                  s2 = s2.fge(z1);
            }
            bool z2IsOne = z2.ffz();
            FieldElement u1 = x1, s1 = l1;
            if (!z2IsOne) {
                  u1 = u1.fge(z2);
                  s1 = s1.fge(z2);
            }
            FieldElement a = s1.fgc(s2);
            FieldElement b = u1.fgc(u2);
            // Reached when b passes fga(): if a passes fga() too, the work goes to Inverse() on
            // this point; any other a gives curve.fml().
            if (b.fga()) {
                  if (a.fga()) {
                        return Inverse();
                  }
                  return curve.fml();
            }
            FieldElement l3, z3;
            // When other's x passes fga(), this point is first taken through rxe() and x1 and y1
            // are read from that copy. Here z3 comes from curve.fmk(BigNumber.jil) rather than
            // from z1 or z2.
            if (x2.fga()) {
                  FieldElement2 normalized = rxe();
                  x1 = normalized.rwy();
                  FieldElement y1 = normalized.Residue();
                  FieldElement y2 = l2;
                  FieldElement lambda = y1.fgc(y2).fgg(x1);
                  x3 = lambda.fgi().fgc(lambda).fgc(x1).fgf();
                  if (x3.fga()) {
                        // An x3 that passes fga() ends early, with yfu().fgn() as l and no z
                        // array; the other early exits build the same shape.
                        return new Polynomial(curve, x3, curve.yfu().fgn(), rxg());
                  }
                  l3 = lambda.fge(x1.fgc(x3)).fgc(x3).fgc(y1).fgg(x3).fgc(x3);
                  z3 = curve.fmk(BigNumber.jil);
            }
            else {
                  // In the general case b becomes b.fgi() and x3 is au1.fge(au2). z3 starts as
                  // a.fge(b) and is multiplied by z2 and then z1, each only where it fails ffz().
                  b = b.fgi();
                  FieldElement au1 = a.fge(u1);
                  FieldElement au2 = a.fge(u2);
                  x3 = au1.fge(au2);
                  if (x3.fga()) {
                        return new Polynomial(curve, x3, curve.yfu().fgn(), rxg());
                  }
                  FieldElement abz2 = a.fge(b);
                  if (!z2IsOne) {
                        abz2 = abz2.fge(z2);
                  }
                  l3 = au2.fgc(b).fgd(abz2, l1.fgc(z1));
                  z3 = abz2;
                  if (!z1IsOne) {
                        z3 = z3.fge(z1);
                  }
            }
            return new Polynomial(curve, x3, l3, new FieldElement[] { z3 }, rxg());
      }
      /// <summary>
      /// Uses this point alone: rxf() returns it as it is, and an x passing fga() gives
      /// curve.fml().
      /// </summary>
      public override FieldElement2 Inverse() {
            if (rxf())
                  return this;
            CipherFactory3 curve = rwu();
            FieldElement x1 = rxa();
            if (x1.fga())
                  return curve.fml();
            FieldElement l1 = rxb();
            FieldElement z1 = rxc()[0];
            bool z1IsOne = z1.ffz();
            // When z1 passes ffz(), l1z1 is plain l1 and z1Squared is z1 itself, which saves two
            // multiplications.
            FieldElement l1z1 = z1IsOne ? l1 : l1.fge(z1);
            FieldElement z1Squared = z1IsOne ? z1 : z1.fgi();
            FieldElement t = l1.fgi().fgc(l1z1).fgc(z1Squared);
            if (t.fga()) {
                  return new Polynomial(curve, t, curve.yfu().fgn(), rxg());
            }
            FieldElement x3 = t.fgi();
            FieldElement z3 = z1IsOne ? t : t.fge(z1Squared);
            FieldElement l3 = (z1IsOne ? x1 : x1.fge(z1)).fgd(t, l1z1).fgc(x3).fgc(z3);
            return new Polynomial(curve, x3, l3, new FieldElement[] { z3 }, rxg());
      }
      /// <summary>
      /// If other's x passes fga() or its z fails ffz(), the work falls back to
      /// Inverse().Add(other). The formula below therefore only ever sees an other whose z passes
      /// ffz(), so z2 never appears in it.
      /// </summary>
      public override FieldElement2 Subtract(FieldElement2 other) {
            if (rxf())
                  return other;
            if (other.rxf())
                  return Inverse();
            CipherFactory3 curve = rwu();
            FieldElement x1 = rxa();
            if (x1.fga()) {
                  return other;
            }
            FieldElement x2 = other.rxa();
            FieldElement z2 = other.rxc()[0];
            if (x2.fga() || !z2.ffz()) {
                  return Inverse().Add(other);
            }
            FieldElement l1 = rxb();
            FieldElement z1 = rxc()[0];
            FieldElement l2 = other.rxb();
            FieldElement x1Squared = x1.fgi();
            FieldElement l1Squared = l1.fgi();
            FieldElement z1Squared = z1.fgi();
            FieldElement l1z1 = l1.fge(z1);
            FieldElement t = z1Squared.fgc(l1Squared).fgc(l1z1);
            FieldElement a = l2.fgf().fge(z1Squared).fgc(l1Squared).fgd(t, x1Squared, z1Squared);
            FieldElement x2z1Squared = x2.fge(z1Squared);
            FieldElement b = x2z1Squared.fgc(t).fgi();
            if (b.fga()) {
                  if (a.fga()) {
                        return other.Inverse();
                  }
                  return curve.fml();
            }
            // Only reached when b fails fga(). An a passing fga() then yields a point whose x is a
            // and whose l is yfu().fgn().
            if (a.fga()) {
                  return new Polynomial(curve, a, curve.yfu().fgn(), rxg());
            }
            FieldElement x3 = a.fgi().fge(x2z1Squared);
            FieldElement z3 = a.fge(b).fge(z1Squared);
            FieldElement l3 = a.fgc(b).fgi().fgd(t, l2.fgf(), z3);
            return new Polynomial(curve, x3, l3, new FieldElement[] { z3 }, rxg());
      }
      /// <summary>
      /// Keeps x and z and replaces l with l.fgc(z). A point with rxf() set, or with an x passing
      /// fga(), comes back as the same instance.
      /// </summary>
      public override FieldElement2 Derivative() {
            if (rxf())
                  return this;
            FieldElement x = rxa();
            if (x.fga())
                  return this;
            FieldElement l = rxb();
            FieldElement z = rxc()[0];
            return new Polynomial(rwu(), x, l.fgc(z), new FieldElement[] { z }, rxg());
      }
}
