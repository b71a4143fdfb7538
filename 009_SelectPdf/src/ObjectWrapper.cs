/// <summary>
/// Wraps one Record for GetWrapped and takes that record's hash code; a null record makes hashing
/// throw.
/// </summary>
internal sealed class ObjectWrapper
{
    private Record _record;

    internal ObjectWrapper(Record fontName)
    {
        _record = fontName;
    }

    internal Record GetWrapped()
    {
        return _record;
    }

    public override int GetHashCode()
    {
        return _record.GetHashCode();
    }
}
