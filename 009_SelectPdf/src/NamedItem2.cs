/// <summary>
/// Abstract named value whose text form and content length both come from GetDescription, the
/// length being the description's hash code.
/// </summary>
internal abstract class NamedItem2 : EncodedValue, IDescribable
{
    public abstract string GetDescription();

    public override string ToString()
    {
        return GetDescription();
    }

    public override int ContentLength()
    {
        return GetDescription().GetHashCode();
    }
}
