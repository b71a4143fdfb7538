/*
 * ItemEnumerator3 returns the current item cast to PdfPage2, and the cast throws for any other
 * item type.
 */
using System.Collections;

sealed class ItemEnumerator3 : CollectionEnumerator, IItemEnumerator, IEnumerator
{
    public PdfPage2 CurrentItem()
    {
        return (PdfPage2)((IEnumerator)this).Current;
    }
}
