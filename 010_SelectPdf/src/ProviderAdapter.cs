/*
 * Returns the one ITimeSink given at construction for every requested type, ignoring the argument.
 */
using System;

internal sealed class ProviderAdapter : ISinkFactory
{
    private ITimeSink sink;

    public ProviderAdapter(ITimeSink @object)
    {
        sink = @object;
    }

    public ITimeSink GetProvider(Type type)
    {
        return sink;
    }
}
