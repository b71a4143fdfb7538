/*
 * Read-only view over CollectionItem entries, with a get-only indexer and a separate factory that
 * returns an EnumeratorBase.
 */
namespace Select.Pdf
{
    using System.Collections;
    using System.Runtime.CompilerServices;

    internal interface IReadOnlyItemCollection : ICollection, IEnumerable
    {
        [IndexerName("Item")]
        CollectionItem this[int iIndex] { get; }

        EnumeratorBase GetReadOnlyEnumerator();
    }
}
