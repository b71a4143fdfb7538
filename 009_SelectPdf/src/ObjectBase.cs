/*
 * Base for objects whose Apply works on the graphics context, page and document held in its public
 * fields; Index starts at -1.
 */
using System;

internal abstract class ObjectBase
{
    public IGraphicsContext Graphics;
    public PdfPage2 Page;
    public Document2 Target;

    public abstract void Apply();

    public int Index = -1;

    protected ObjectBase()
    {
    }
}
