/*
 * Disposable enumerator with a settable tag and name that reports its index. It arranges content
 * at an offset onto a PdfPage2, optionally within a group and a tile.
 */
namespace Select.Pdf
{
    using System;
    using System.Collections;
    using System.Drawing;

    internal interface ITextEnumerator : IEnumerator, IDisposable
    {
        object GetTag();
        void SetTag(object value);

        string GetCurrentName();
        void SetCurrentName(string value);

        int GetCurrentIndex();
        SizeF Arrange(PointF szlParentOffset, PdfPage2 psurfTile);
        SizeF ArrangeInGroup(PointF szlParentOffset, PdfPage2 psurfTile, int iGroupId, int iTileId);
    }
}
