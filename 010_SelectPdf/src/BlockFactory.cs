/// <summary>
/// Creates Section blocks, either from an attribute set or from a context and owner.
/// </summary>
internal sealed class BlockFactory : IFactory
{
    public Section CreateBlock(AttributeSet attributes)
    {
        return new Section(attributes);
    }

    public Section CreateBlockFor(Context context, wu owner)
    {
        return new Section(context, owner);
    }
}
