/*
 * Holds a graphics context, its page and a document, but Apply always throws
 * InvalidOperationException.
 */
using System;

internal sealed class ReadOnlyWrapper : ObjectBase
{
    public ReadOnlyWrapper(IGraphicsContext context, Document2 document)
    {
        this.ahem = context;
        // The page is null unless the context is a DocumentLayout whose host is a PdfPage2.
        this.ahen = (context as DocumentLayout)?.Host() as PdfPage2;
        this.Target = document;
    }

    public override void Apply()
    {
        throw new InvalidOperationException(StringResolver.Decode(-75905201));
    }
}
