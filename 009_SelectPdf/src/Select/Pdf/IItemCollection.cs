/*
 * Contract for an ordered, index-addressable list of PdfPage2 pages. The Create overloads build
 * new pages, and each overload takes the previous one's arguments plus more.
 */
namespace Select.Pdf
{
    using System.Collections;
    using System.Drawing;
    using System.Runtime.CompilerServices;

    internal interface IItemCollection : ICollection, IEnumerable
    {
        [IndexerName("Item")]
        PdfPage2 this[int index] { get; set; }

        PdfPage2 Create(Margins2 enmColorIndexing);
        PdfPage2 CreateSized(SizeF szlExtent, Margins2 enmColorIndexing);
        PdfPage2 CreateSizedStyled(SizeF szlExtent, LocalPageOrientation szlTileSize, Margins2 enmColorIndexing);
        PdfPage2 CreateIndexedSized(int iGroupId, SizeF szlExtent, LocalPageOrientation szlTileSize, Margins2 enmColorIndexing);
        void Insert(int iIndex, PdfPage2 psurfNew);
        void Add(PdfPage2 psurfNew);
        int IndexOf(PdfPage2 psurfNew);
        void AddRange(PdfPage2[] apsurfNew);
        void SetItem(int iIndex, PdfPage2 psurfNew);
        bool Contains(PdfPage2 psurfNew);
        int LastIndexOf(PdfPage2 psurfNew);
        void Remove(PdfPage2 psurfNew);
        /// <summary>
        /// The new modifier hides the non-generic GetEnumerator, so implementers must supply both;
        /// this one yields an IItemEnumerator whose CurrentItem returns a typed page.
        /// </summary>
        new IItemEnumerator GetEnumerator();
    }
}
