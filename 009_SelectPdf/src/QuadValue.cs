/// <summary>
/// Holds four mutable ints with plain accessors. RotateValues writes its single argument into all
/// four fields, after which AllValuesEqual, which compares B, C and D against A, returns true. The
/// constructor takes the four values in A, B, C, D order.
/// </summary>
internal sealed class QuadValue
{
    private int valueA;

    private int valueB;

    private int valueC;

    private int valueD;

    public QuadValue(int valueA, int valueB, int valueC, int valueD)
    {
        this.valueA = valueA;
        this.valueB = valueB;
        this.valueC = valueC;
        this.valueD = valueD;
    }

    public int GetValueA()
    {
        return valueA;
    }

    public void SetValueA(int value)
    {
        valueA = value;
    }

    public int GetValueB()
    {
        return valueB;
    }

    public void SetValueB(int value)
    {
        valueB = value;
    }

    public int GetValueC()
    {
        return valueC;
    }

    public void SetValueC(int value)
    {
        valueC = value;
    }

    public int GetValueD()
    {
        return valueD;
    }

    public void SetValueD(int value)
    {
        valueD = value;
    }

    public void RotateValues(int value)
    {
        valueD = (valueC = (valueB = (valueA = value)));
    }

    internal bool AllValuesEqual()
    {
        return valueA == valueB && valueA == valueC && valueA == valueD;
    }
}
