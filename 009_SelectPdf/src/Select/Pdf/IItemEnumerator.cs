/*
 * Enumerator that also exposes the current element typed as PdfPage2.
 */
namespace Select.Pdf
{
    using System.Collections;

    internal interface IItemEnumerator : IEnumerator
    {
        PdfPage2 CurrentItem();
    }
}
