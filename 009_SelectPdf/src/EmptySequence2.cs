/// <summary>
/// An element collection that a DER encoder writes as an indefinite-length sequence.
/// </summary>
internal sealed partial class EmptySequence2
: ElementCollection2
{
    #region static_fields
    /// <summary>
    /// A single shared object for sequences with no elements, which Create2 returns whenever the
    /// source list is empty.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public static readonly EmptySequence2 Instance =
        new EmptySequence2();

    #endregion //static_fields

    #region static_methods

    public static EmptySequence2 Create2(ElementList4 sequence)
    {
        if (sequence.GetCount() >= 1)
        {
            return new EmptySequence2(sequence);
        }

        return Instance;
    }
    #endregion // static_methods

    #region internal_methods

    internal override void WriteTo(TlvWriter a)
    {
        if (a is DerEncoder)
        {
            // 0x30 is the constructed SEQUENCE tag and 0x80 marks an indefinite length, so no
            // length has to be computed before the elements are written.
            a.akrs.WriteByte((byte)0x30);
            a.akrs.WriteByte((byte)0x80);

            foreach (DerEncodableBase primitive in this)
            {
                a.WriteValue(primitive);
            }

            // Two zero bytes form the end-of-contents marker that closes the indefinite length.
            a.akrs.WriteByte((byte)0x00);
            a.akrs.WriteByte((byte)0x00);
        }
        else
        {
            // Writers other than DerEncoder use the base collection's encoding.
            base.WriteTo(a);
        }
    }
    #endregion // internal_methods
}
