/// <summary>
/// Generic pair holding one value of each type. IsDefault is true only when the pair was made with
/// the parameterless constructor and neither setter has been called since. The two-argument
/// constructor leaves the flag false even when both values it receives are defaults.
/// </summary>
internal sealed class Pair<T0, T1>
{
    private bool defaultFlag;
    private T0 type;
    private T1 value;

    public Pair()
    {
        type = default(T0);
        value = default(T1);
        defaultFlag = true;
    }

    public Pair(T0 type, T1 value)
    {
        this.type = type;
        this.value = value;
    }

    public T0 GetFirst()
    {
        return type;
    }

    public void SetFirst(T0 value)
    {
        type = value;
        defaultFlag = false;
    }

    public T1 GetSecond()
    {
        return value;
    }

    public void SetSecond(T1 value)
    {
        this.value = value;
        defaultFlag = false;
    }

    public bool IsDefault()
    {
        return defaultFlag;
    }
}
