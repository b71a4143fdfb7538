using System.Drawing;

/// <summary>
/// Lookup key for a font, made from a family and a style. Equality compares family names and
/// styles. The hash is (391 + family hash) * 23 + style hash. The symbol flag is computed once,
/// from FileTypeRegistry.AreAllKnown on the family name, when the key is built. The family must be
/// non-null, because its Name is read in the constructor.
/// </summary>
internal sealed class FontKey2
{
    private readonly FontFamily family;
    private readonly FontStyle style;
    private readonly bool isSymbol;
    public FontKey2(FontFamily fontFamily, FontStyle fontStyle)
    {
        family = fontFamily;
        style = fontStyle;
        isSymbol = FileTypeRegistry.AreAllKnown(fontFamily.Name);
    }
    public string FamilyName()
    {
        return Family().Name;
    }
    public FontStyle Style()
    {
        return style;
    }
    public FontFamily Family()
    {
        return family;
    }
    public bool IsSymbol()
    {
        return isSymbol;
    }
    public override bool Equals(object obj)
    {
        FontKey2 other = obj as FontKey2;
        if (other == null) {
            return false;
        }
        return FamilyName() == other.FamilyName() && Style() == other.Style();
    }
    public override int GetHashCode()
    {
        int hash = (391 + family.GetHashCode()) * 23;
        return hash + style.GetHashCode();
    }
}
