/// <summary>
/// Public abstract class
/// </summary>
public abstract class ValueHolder3
{
    private int amount;

    /// <summary>
    /// The parameterless overload returns the stored amount and the int overload replaces it.
    /// </summary>
    public virtual int Amount()
    {
        return amount;
    }

    public virtual void Amount(int value)
    {
        amount = value;
    }
}
