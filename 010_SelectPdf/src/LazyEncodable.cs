/*
 * Wraps a SequenceSource, exposing its reader and building a new LazySequence from its items each
 * time the primitive form is requested.
 */
using System.Configuration.Provider;

internal sealed class LazyEncodable
    : Asn1Object
{
    private readonly SequenceSource source;

    public LazyEncodable(SequenceSource privKey)
    {
        source = privKey;
    }

    public IReaderSource GetInnerSequence()
    {
        return source.GetReader();
    }

    public override Asn1Object2 ToPrimitive()
    {
        return new LazySequence(source.GetItems());
    }
}
