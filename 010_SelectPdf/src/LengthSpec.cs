/// <summary>
/// Holds an amount tagged with kind 1, 2 or 4. The private constructor leaves the three factories
/// as the only way to build one, so kind is always one of these, and FromFour always carries amount
/// zero.
/// </summary>
internal sealed class LengthSpec
{
    private int kind;
    private float amount;

    private LengthSpec(int kind, float amount)
    {
        this.kind = kind;
        this.amount = amount;
    }

    public float GetAmount()
    {
        return amount;
    }

    public static LengthSpec FromOne(float amount)
    {
        return new LengthSpec(1, amount);
    }

    public static LengthSpec FromTwo(float amount)
    {
        return new LengthSpec(2, amount);
    }

    public static LengthSpec FromFour()
    {
        return new LengthSpec(4, 0f);
    }

    public bool IsKindOne()
    {
        return kind == 1;
    }

    public bool IsKindTwo()
    {
        return kind == 2;
    }

    public bool IsKindFour()
    {
        return kind == 4;
    }
}
