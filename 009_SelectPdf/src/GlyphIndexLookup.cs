/// <summary>
/// Returns the code mapped to the name in the shared CodeReader.CodeMap, or 0 when the name is
/// absent.
/// </summary>
internal sealed class GlyphIndexLookup : CodeReader
{
    public override ushort GetCode(string name)
    {
        ushort code;
        if (CodeReader.CodeMap.TryGetValue(name, out code))
        {
            return code;
        }

        return 0;
    }
}
