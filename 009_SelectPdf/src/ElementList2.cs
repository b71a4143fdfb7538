/*
 * Keeps a list of ShallowCloneable elements: adding rejects null, reading checks bounds, and
 * copying clones each element.
 */
using System.Diagnostics;

internal sealed class ElementList2 : ObjectCollection2
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public ShallowCloneable this[int a]
    {
        get
        {
            // Valid indexes run from 0 to GetCount() minus 1; any other index throws
            // IndexOutOfRangeException.
            if (a < 0 || a >= GetCount())
            {
                throw new System.IndexOutOfRangeException(StringResolver.Decode(-75564224));
            }
            return GetItems()[a] as ShallowCloneable;
        }
    }
    /// <summary>
    /// Dodaje objekat u kolekciju.
    /// </summary>
    /// <param name="a">objekat koji zelimo da dodamo u kolekciju.</param>
    internal void AppendElement(ShallowCloneable a)
    {
        if (a == null)
        {
            throw new System.NullReferenceException(StringResolver.Decode(-75567751));
        }
        GetItems().Add(a); //Dodavanje objekta u kolekciju.
    }
    internal ElementList2 DeepCopy()
    {
        ElementList2 kList = new ElementList2();
        for (int pIndex = 0; pIndex < GetItems().Count; pIndex++)
        {
            // Items that are not ShallowCloneable are skipped, so the copy can hold fewer
            // elements. If a Clone returns null, AppendElement throws.
            if (GetItems()[pIndex] is ShallowCloneable)
            {
                kList.AppendElement((GetItems()[pIndex] as ShallowCloneable).Clone());
            }
        }
        return kList;
    }
}
