/// <summary>
/// Holds three values of independent types, fixed at construction; the fields are readonly and each
/// getter returns one of them unchanged.
/// </summary>
internal sealed class Triple<T0, T1, T2>
{
    private readonly T0 _first;
    private readonly T1 _second;
    private readonly T2 _third;

    public Triple(T0 first, T1 second, T2 third)
    {
        _first = first;
        _second = second;
        _third = third;
    }

    public T0 GetFirst()
    {
        return _first;
    }

    public T1 GetSecond()
    {
        return _second;
    }

    public T2 GetThird()
    {
        return _third;
    }
}
