/*
 * Holds three int-keyed dictionaries, for anchors, offset arrays and lists of offset arrays,
 * created empty and filled by callers.
 */
using System.Collections.Generic;

internal sealed class Cell2
{
    internal IDictionary<int, AnchorInfo> definitions;
    internal IDictionary<int, Offset[]> arrays;
    internal IDictionary<int, IList<Offset[]>> arrayLists;

    internal Cell2()
    {
        definitions = new Dictionary<int, AnchorInfo>();
        arrays = new Dictionary<int, Offset[]>();
        arrayLists = new Dictionary<int, IList<Offset[]>>();
    }
}
