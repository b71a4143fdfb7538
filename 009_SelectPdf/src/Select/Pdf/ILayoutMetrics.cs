/*
 * Layout sizing contract covering size, margins, width and height factors, offsets and the
 * renderer. It also returns a parent metrics object, so metrics can be walked up a chain.
 */
namespace Select.Pdf
{
    using System.Drawing;

    internal interface ILayoutMetrics
    {
        SizeF GetSize();
        void SetSize(SizeF szlMinValue);

        ImageFrameCollection GetBounds();

        ComponentBase GetMargins();
        void SetMargins(ComponentBase lagGrid);

        float GetWidthFactor();
        float GetHeightFactor();
        float GetLeftOffset();
        float GetTopOffset();
        IGraphicsContext GetRenderer();
        ILayoutMetrics GetParentMetrics();
    }
}
