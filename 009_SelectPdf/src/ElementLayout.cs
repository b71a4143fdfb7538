/*
 * Holds the paint, bounds and transform of one page element as settable values; each getter
 * returns what its setter last stored, with no checks, and unset fields are null or
 * RectangleF.Empty.
 */
using System.Drawing;

public class ElementLayout
{
    private PdfPage4 paint;
    private RectangleF bounds;
    private ImageDescriptor transform;
    public PdfPage4 GetPaint()
    {
        return paint;
    }
    public void SetPaint(PdfPage4 value)
    {
        paint = value;
    }
    public RectangleF GetBounds()
    {
        return bounds;
    }
    public void SetBounds(RectangleF value)
    {
        bounds = value;
    }
    public ImageDescriptor GetTransform()
    {
        return transform;
    }
    public void SetTransform(ImageDescriptor value)
    {
        transform = value;
    }
}
