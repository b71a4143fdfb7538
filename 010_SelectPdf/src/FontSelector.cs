/*
 * Resolves which font resource a text element uses. It holds a resource name, a font property
 * holder, and a fallback holder built from the context. TryUseFontResource may redirect the name
 * and the font by looking the name up in the font's own attributes. IsSymbolicFont and
 * NeedsEmbedding read the current pair, so their answers can change after a successful redirect.
 */
using System;

internal sealed class FontSelector : IMetadata
{
    private AttributeKey resourceName;
    private PropertyHolder font;
    private PropertyHolder defaultFont;

    internal FontSelector(string name, PropertyHolder font, Context context)
    {
        resourceName = KeyFactory2.tps(name);
        this.font = font;
        string defaultName = StringChecks.GetNullText();
        AttributeSet defaultAttributes = context.hwg().tpu();
        // The fallback is built even when a font is given, because TryUseFontResource switches to
        // it when the entry it finds is a bare key.
        defaultFont = new PropertyHolder(defaultName).SetAttributes(defaultAttributes);
        if (this.font == null)
        {
            this.font = defaultFont;
        }
    }

    public string GetResourceName()
    {
        return resourceName.afpk();
    }

    public PropertyHolder GetFont()
    {
        return font;
    }

    public bool IsSymbolicFont()
    {
        string name = resourceName.afpk();
        // Each test needs two things: the font's name equals one table string, and
        // StringChecks.IsAllowed accepts the resource name against that same string.
        bool firstMatch = StringTable.qdu(-1702940007).Equals(font.GetName()) && StringChecks.IsAllowed(name, StringTable.qdu(-1702940007));
        bool secondMatch = StringTable.qdu(-1702940077).Equals(font.GetName()) && StringChecks.IsAllowed(name, StringTable.qdu(-1702940077));
        return firstMatch | secondMatch;
    }

    public bool NeedsEmbedding()
    {
        if (IsSymbolicFont())
        {
            return false;
        }
        return !StringChecks.MatchesKind(font);
    }

    public bool TryUseFontResource()
    {
        Value value = null;
        AttributeSet attributes = font.GetAttributes();
        if (attributes != null)
        {
            value = attributes.tja(resourceName);
        }
        // Null attributes and a missing entry both end here with nothing changed.
        if (value == null)
        {
            return false;
        }
        bool used = false;
        if (value.adqs())
        {
            resourceName = (AttributeKey)value;
            font = defaultFont;
            used = true;
        }
        else if (value.adqt())
        {
            AttributeKey key = null;
            AttributeSet set = null;
            NodeList list = (NodeList)value;
            // A list with fewer than two items leaves key and set null. The method then returns
            // false and keeps the old name and font.
            if (list.wlb() > 1)
            {
                key = list.wlg(0);
                set = list.wlc(1);
            }
            used = key != null && set != null;
            if (used)
            {
                resourceName = key;
                font = new PropertyHolder(set);
            }
        }
        return used;
    }
}
