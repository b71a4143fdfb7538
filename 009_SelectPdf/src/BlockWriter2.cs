/*
 * Stores a context's document, wrapped in a WrappedSource, in the inherited named table under the
 * context's locator, or removes the entry under the locator name when one exists; both methods
 * throw on a null context.
 */
using System;

internal sealed class BlockWriter2 : NamedObjectTable
{
    public void WriteBlock(DocumentContext context)
    {
        if (context == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        WrappedSource source = new WrappedSource(context.GetDocument());
        AddItem(context.GetOrCreateLocator(), source);
    }

    public void WriteBlockIfPresent(DocumentContext context)
    {
        if (context == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (ContainsName(context.GetLocatorName()))
        {
            RemoveNamed(context.GetLocatorName());
        }
    }
}
