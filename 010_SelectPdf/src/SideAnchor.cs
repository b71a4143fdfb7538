/*
 * Arrow end renderer with order 7 that sets paint on the canvas through iik both before and after
 * an arrow end is drawn.
 */
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

internal sealed class SideAnchor : ArrowRendererBase
{
    public override int GetOrder()
    {
        return 7;
    }

    /// <summary>
    /// TOP and LEFT ends get iqk(), while RIGHT and BOTTOM get GetCurrentPaint(). Any other
    /// direction leaves the canvas untouched, and FinishArrow uses the same mapping.
    /// </summary>
    protected internal override void PrepareArrow(Canvas at, DrawableBase.ArrowDirection pos)
    {
        switch (pos)
        {
            case DrawableBase.ArrowDirection.TOP:
            case DrawableBase.ArrowDirection.LEFT:
                at.iik(this.iqk());
                break;
            case DrawableBase.ArrowDirection.RIGHT:
            case DrawableBase.ArrowDirection.BOTTOM:
                at.iik(this.GetCurrentPaint());
                break;
            default:
                break;
        }
    }

    protected internal override void FinishArrow(Canvas at, DrawableBase.ArrowDirection pos)
    {
        switch (pos)
        {
            case DrawableBase.ArrowDirection.TOP:
            case DrawableBase.ArrowDirection.LEFT:
                at.iik(this.iqk());
                break;
            case DrawableBase.ArrowDirection.RIGHT:
            case DrawableBase.ArrowDirection.BOTTOM:
                at.iik(this.GetCurrentPaint());
                break;
            default:
                break;
        }
    }
}
