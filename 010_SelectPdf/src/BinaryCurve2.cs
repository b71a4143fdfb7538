/*
 * Represents an element of the binary field F2m. fieldImpl holds its bits, while dimension m plus
 * exponents describe the reduction polynomial: representation 2 means a single middle exponent k,
 * and 3 means three exponents k, k2 and k3. Each operation delegates to fieldImpl and wraps the
 * result in a new element that shares the same m and exponents array, so elements derived from one
 * another stay in the same field.
 */
using System;

internal sealed class BinaryCurve2 : CurveBase
{
    private int representation;
    private int dimension;
    private int[] exponents;
    internal FieldImpl fieldImpl;

    [Obsolete("Use ECCurve.FromBigInteger to construct field elements")]
    public BinaryCurve2(int m, int k, int k2, int k3, BigNumber x)
    {
        // x must be non-null, x.jjw() must not be negative, and x.jjl() must be no larger than m.
        if (x == null || x.jjw() < 0 || x.jjl() > m)
        {
            throw new ArgumentException("Value of x must be in the range [0, m]", "x");
        }

        // k2 and k3 both 0 select the one-exponent form; otherwise 0 < k2 < k3 is required, e.g.
        // (k, 0, 0) or (k, 2, 5).
        if (k2 == 0 && k3 == 0)
        {
            representation = 2;
            exponents = new int[1] { k };
        }
        else
        {
            if (k2 >= k3)
            {
                throw new ArgumentException("k2 must be smaller than k3");
            }

            if (k2 <= 0)
            {
                throw new ArgumentException("k2 must be larger than 0");
            }

            representation = 3;
            exponents = new int[3] { k, k2, k3 };
        }

        dimension = m;
        fieldImpl = new FieldImpl(x);
    }

    /// <summary>
    /// Performs no checks and keeps ks by reference, so the array must not change afterwards.
    /// </summary>
    internal BinaryCurve2(int m, int[] ks, FieldImpl x)
    {
        dimension = m;
        representation = ((ks.Length == 1) ? 2 : 3);
        exponents = ks;
        fieldImpl = x;
    }

    public override int GetFieldDegree()
    {
        return fieldImpl.rei();
    }

    public override bool IsZero()
    {
        return fieldImpl.ree();
    }

    public override bool IsOne()
    {
        return fieldImpl.reg();
    }

    public override bool IsSquare()
    {
        return fieldImpl.rej();
    }

    public override BigNumber GetA()
    {
        return fieldImpl.rek();
    }

    public override string GetCurveName()
    {
        return "F2m";
    }

    public override int GetFieldSize()
    {
        return dimension;
    }

    public static void CheckCompatible(FieldElement a, FieldElement b)
    {
        // Requires both elements to be BinaryCurve2 with the same representation, m and exponents.
        // The arithmetic methods below do not call this; they cast directly, which throws
        // InvalidCastException for other element types.
        if (!(a is BinaryCurve2) || !(b is BinaryCurve2))
        {
            throw new ArgumentException("Field elements are not both instances of F2mFieldElement");
        }

        BinaryCurve2 first = (BinaryCurve2)a;
        BinaryCurve2 second = (BinaryCurve2)b;
        if (first.representation != second.representation)
        {
            throw new ArgumentException("One of the field elements are not elements has incorrect representation");
        }

        if (first.dimension != second.dimension || !ArrayUtil.umn(first.exponents, second.exponents))
        {
            throw new ArgumentException("Field elements are not elements of the same field F2m");
        }
    }

    public override FieldElement Add(FieldElement b)
    {
        // Copied with reo() first because ree changes its receiver in place; without the copy this
        // element would change.
        FieldImpl sum = fieldImpl.reo();
        BinaryCurve2 other = (BinaryCurve2)b;
        sum.ree(other.fieldImpl, 0);
        return new BinaryCurve2(dimension, exponents, sum);
    }

    public override FieldElement Square()
    {
        return new BinaryCurve2(dimension, exponents, fieldImpl.rel());
    }

    /// <summary>
    /// In characteristic 2 subtraction equals addition, and for the same reason Negate returns the
    /// element itself.
    /// </summary>
    public override FieldElement Subtract(FieldElement b)
    {
        return Add(b);
    }

    public override FieldElement Multiply(FieldElement b)
    {
        return new BinaryCurve2(dimension, exponents, fieldImpl.reg(((BinaryCurve2)b).fieldImpl, dimension, exponents));
    }

    public override FieldElement fgc(FieldElement b, FieldElement c, FieldElement d)
    {
        return MultiplySubtract(b, c, d);
    }

    public override FieldElement MultiplySubtract(FieldElement b, FieldElement c, FieldElement d)
    {
        FieldImpl ax = fieldImpl;
        FieldImpl bx = ((BinaryCurve2)b).fieldImpl;
        FieldImpl cx = ((BinaryCurve2)c).fieldImpl;
        FieldImpl dx = ((BinaryCurve2)d).fieldImpl;
        FieldImpl product = ax.reh(bx, dimension, exponents);
        FieldImpl product2 = cx.reh(dx, dimension, exponents);
        // If reh returned an operand's own object, it is copied before the in-place ree so that
        // operand is left unchanged; rei then applies m and the exponents to the sum.
        if (product == ax || product == bx)
        {
            product = product.reo();
        }

        product.ree(product2, 0);
        product.rei(dimension, exponents);
        return new BinaryCurve2(dimension, exponents, product);
    }

    public override FieldElement Divide(FieldElement b)
    {
        FieldElement inverse = b.Invert();
        return Multiply(inverse);
    }

    public override FieldElement Negate()
    {
        return this;
    }

    public override FieldElement SquareRoot()
    {
        return new BinaryCurve2(dimension, exponents, fieldImpl.reg(dimension, exponents));
    }

    public override FieldElement AddProduct(FieldElement b, FieldElement c)
    {
        return MultiplyAdd(b, c);
    }

    public override FieldElement MultiplyAdd(FieldElement b, FieldElement c)
    {
        FieldImpl ax = fieldImpl;
        FieldImpl bx = ((BinaryCurve2)b).fieldImpl;
        FieldImpl cx = ((BinaryCurve2)c).fieldImpl;
        FieldImpl squared = ax.rej(dimension, exponents);
        FieldImpl product = bx.reh(cx, dimension, exponents);
        // Same guard as in MultiplySubtract, so that this element is not changed.
        if (squared == ax)
        {
            squared = squared.reo();
        }

        squared.ree(product, 0);
        squared.rei(dimension, exponents);
        return new BinaryCurve2(dimension, exponents, squared);
    }

    public override FieldElement ScaleBy(int k)
    {
        // A k below 1 returns this element unchanged.
        if (k < 1)
        {
            return this;
        }

        return new BinaryCurve2(dimension, exponents, fieldImpl.ree(k, dimension, exponents));
    }

    public override FieldElement Invert()
    {
        return new BinaryCurve2(dimension, exponents, fieldImpl.reh(dimension, exponents));
    }

    public override FieldElement Halve()
    {
        // fieldImpl.reg() and ree() are the IsOne and IsZero tests, so one and zero return
        // themselves; any other element gives ScaleBy(m - 1).
        if (fieldImpl.reg() || fieldImpl.ree())
        {
            return this;
        }

        return ScaleBy(dimension - 1);
    }

    public int GetBasisType()
    {
        return representation;
    }

    public int GetDimension()
    {
        return dimension;
    }

    public int GetK1()
    {
        return exponents[0];
    }

    public int GetK2()
    {
        // The one-exponent form has no k2 or k3 and reports 0 for them, matching the constructor's
        // input.
        if (exponents.Length >= 2)
        {
            return exponents[1];
        }

        return 0;
    }

    public int GetK3()
    {
        if (exponents.Length >= 3)
        {
            return exponents[2];
        }

        return 0;
    }

    public override bool Equals(object other)
    {
        if (other == this)
        {
            return true;
        }

        BinaryCurve2 element = other as BinaryCurve2;
        if (element != null)
        {
            return IsEqualTo(element);
        }

        return false;
    }

    public bool IsEqualTo(BinaryCurve2 other)
    {
        // The field parameters must match before the values are compared.
        if (dimension == other.dimension && representation == other.representation && ArrayUtil.umn(exponents, other.exponents))
        {
            return fieldImpl.ren(other.fieldImpl);
        }

        return false;
    }

    public override int GetHashCode()
    {
        // Combines the value, m and exponents so that equal elements hash alike.
        return fieldImpl.GetHashCode() ^ dimension ^ ArrayUtil.umn(exponents);
    }
}
