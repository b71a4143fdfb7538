/// <summary>
/// Encodable pair of big integers that is read from, or written to, a two-element sequence, first
/// element then second. The sequence constructor converts elements 0 and 1 and ignores any elements
/// beyond them. Cast returns null or an existing instance as is, parses a sequence, and throws for
/// any other type.
/// </summary>
internal sealed class PairedValues : DerEncodableBase
{
    private BigInteger first;
    private BigInteger second;

    internal PairedValues( BigInteger firstValue, BigInteger secondValue )
    {
        first = firstValue;
        second = secondValue;
    }

    private PairedValues( EncodableSequence sequence )
    {
        first = BinaryValue.FromObject( ( object )sequence[0] ).ToSizedBuffer();
        second = BinaryValue.FromObject( ( object )sequence[1] ).ToSizedBuffer();
    }

    internal BigInteger First()
    {
        return first;
    }

    internal BigInteger Second()
    {
        return second;
    }

    internal static PairedValues Cast( object value )
    {
        if ( value == null || value is PairedValues )
        {
            return ( PairedValues )value;
        }
        if ( value is EncodableSequence )
        {
            return new PairedValues( ( EncodableSequence )value );
        }
        throw new System.ArgumentException(StringResolver.Decode(-75586439));
    }

    public override EncodedValue GetMetadata()
    {
        // Writes first at index 0 and second at index 1, the same positions the sequence
        // constructor reads.
        DerEncodableBase[] items = new DerEncodableBase[2];
        items[0] = new BinaryValue( this.First() );
        items[1] = new BinaryValue( Second() );
        return new ElementCollection2( items );
    }
}
