/// <summary>
/// Encodable structure of an optional source value plus optional columns and rows counts, each
/// count limited to 1 through 999. The internal constructor validates any counts it is given. The
/// private constructor rebuilds the object from a decoded sequence, in which the counts arrive as
/// elements tagged 0 and 1. GetMetadata writes back only the parts that are present, in that same
/// tagging.
/// </summary>
internal sealed class DimensionSpec : DerEncodableBase
{
    private readonly BinaryValue source;
    private readonly BinaryValue columns;
    private readonly BinaryValue rows;
    /// <summary>
    /// These limits are instance field initializers, which run before either constructor body, so
    /// the range checks always see 1 and 999.
    /// </summary>
    private readonly int minColumns = 1;
    private readonly int maxColumns = 999;
    private readonly int minRows = 1;
    private readonly int maxRows = 999;

    internal DimensionSpec( BinaryValue sourceValue, BinaryValue columnsValue, BinaryValue rowsValue )
    {
        // Null counts are allowed and skip validation. For example, 0 or 1000 columns throws,
        // while 999 is accepted.
        if ( columnsValue != null )
        {
            if ( columnsValue.ToBuffer().IntValue() < minColumns || columnsValue.ToBuffer().IntValue() > maxColumns )
            {
                throw new System.ArgumentException(StringResolver.Decode(-75932430));
            }
        }
        if ( rowsValue != null )
        {
            if ( rowsValue.ToBuffer().IntValue() < minRows || rowsValue.ToBuffer().IntValue() > maxRows )
            {
                throw new System.ArgumentException(StringResolver.Decode(-75932506));
            }
        }
        source = sourceValue;
        columns = columnsValue;
        rows = rowsValue;
    }

    private DimensionSpec( EncodableSequence sequence )
    {
        for ( int index = 0; index < sequence.GetCount(); index++ )
        {
            // Any untagged BinaryValue becomes the source, with a later one replacing an earlier
            // one; elements of other types are skipped.
            if ( sequence[index] is BinaryValue )
            {
                source = ( BinaryValue )sequence[index];
            }
            else if ( sequence[index] is TaggedEncoder )
            {
                TaggedEncoder tagged = ( TaggedEncoder )sequence[index];
                switch ( tagged.GetKind() )
                {
                    case 0:
                        columns = BinaryValue.FromEncoded( ( ResourceKey )tagged, false );
                        if ( columns.ToBuffer().IntValue() < minColumns || columns.ToBuffer().IntValue() > maxColumns )
                        {
                            throw new System.ArgumentException(StringResolver.Decode(-75932566));
                        }
                        break;
                    case 1:
                        rows = BinaryValue.FromEncoded( ( ResourceKey )tagged, false );
                        if ( rows.ToBuffer().IntValue() < minRows || rows.ToBuffer().IntValue() > maxRows )
                        {
                            throw new System.ArgumentException(StringResolver.Decode(-75932566));
                        }
                        break;
                    // A tag other than 0 or 1 rejects the whole sequence.
                    default:
                        throw new System.ArgumentException(StringResolver.Decode(-75586074));
                }
            }
        }
    }

    internal static DimensionSpec FromObject( object value )
    {
        // Null maps to null and an existing instance is returned as is. Anything else that is not
        // a sequence throws, with its type name in the message.
        if ( value == null || value is DimensionSpec )
        {
            return ( DimensionSpec )value;
        }
        if ( value is EncodableSequence )
        {
            return new DimensionSpec( ( EncodableSequence )value );
        }
        throw new System.ArgumentException(StringResolver.Decode(-75932660) + value.GetType().FullName);
    }

    internal BinaryValue GetSource()
    {
        return source;
    }

    internal BinaryValue GetColumns()
    {
        return columns;
    }

    internal BinaryValue GetRows()
    {
        return rows;
    }

    public override EncodedValue GetMetadata()
    {
        // The order is fixed as source, columns, rows; with only columns set, the list holds just
        // the element tagged 0.
        ElementList4 list = new ElementList4( System.Array.Empty<DerEncodableBase>() );
        if ( source != null )
        {
            list.AddRange( new DerEncodableBase[] { source } );
        }
        if ( columns != null )
        {
            list.AddRange( new DerEncodableBase[] { new TaggedEncoder( false, 0, ( DerEncodableBase )columns ) } );
        }
        if ( rows != null )
        {
            list.AddRange( new DerEncodableBase[] { new TaggedEncoder( false, 1, ( DerEncodableBase )rows ) } );
        }
        return new ElementCollection2( list );
    }
}
