using System;

internal sealed class Triangle : Component, INamed
{
    private readonly BitStringHolder pointA;
    private readonly BitStringHolder pointB;
    private readonly BitStringHolder pointC;
    private readonly BitStringHolder differenceCB;
    private readonly BigNumber sideAB;
    private readonly BigNumber sideAC;
    private readonly BigNumber sideBC;

    public Triangle(ByteSource source)
    {
        pointA = new BitStringHolder(source);
        pointB = new BitStringHolder(source);
        pointC = new BitStringHolder(source);
        differenceCB = new BitStringHolder(source);
        sideAB = pointA.GetBits().jjw(pointB.GetBits().jjy(BigNumber.jil));
        sideAC = pointA.GetBits().jjw(pointC.GetBits().jjy(BigNumber.jil));
        sideBC = ModularMath.yen(pointB.GetBits(), pointC.GetBits());
    }

    public Triangle(BigNumber a, BigNumber b, BigNumber c)
    {
        int comparison = b.jjn(c);

        if (comparison >= 0)
        {
            if (comparison == 0)
            {
                throw new ArgumentException(StringTable.qdu(-1703193248));
            }

            BigNumber first = b;
            BigNumber second = c;
            b = second;
            c = first;
        }

        pointA = new BitStringHolder(a);
        pointB = new BitStringHolder(b);
        pointC = new BitStringHolder(c);
        differenceCB = new BitStringHolder(ModularMath.yen(c, b));
        sideAB = a.jjw(b.jjy(BigNumber.jil));
        sideAC = a.jjw(c.jjy(BigNumber.jil));
        sideBC = ModularMath.yen(b, c);
    }
    #region Properties

    public BigNumber GetVectorBminusC()
    {
        return this.pointB.GetBits().jjv(this.pointC.GetBits());
    }

    public BigNumber GetA()
    {
        return this.pointA.GetBits();
    }

    public BigNumber GetB()
    {
        return this.pointB.GetBits();
    }

    public BigNumber GetC()
    {
        return this.pointC.GetBits();
    }

    public BigNumber GetSideAB()
    {
        return this.sideAB;
    }

    public BigNumber GetSideAC()
    {
        return this.sideAC;
    }

    public BigNumber GetSideBC()
    {
        return this.sideBC;
    }

    #endregion

    #region Component

    public String Name()
    {
        return StringTable.qdu(-1703237835);
    }

    public override byte[] hnj()
    {
        try
        {
            return base.hnj();
        }
        catch (Exception)
        {
            return null;
        }
    }

    public override void Encode(ByteWriter2 writer)
    {
        writer.hea(pointA, pointB, pointC, differenceCB);
    }

    #endregion
}
