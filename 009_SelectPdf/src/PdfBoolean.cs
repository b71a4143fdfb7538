/*
 * Encodes a boolean as a single byte, where any nonzero byte reads as true. Values built from a
 * bool use 0xff for true and 0 for false, and the shared True and False instances are built that
 * way. Equality compares truth values rather than bytes, so a wrapped 0x01 equals True.
 */
using System;

/// <summary>
///obj bool
/// </summary>
internal sealed class PdfBoolean:EncodedValue
{
    #region consts
    #endregion

    #region members
    private byte value;
    #endregion

    #region events
    #endregion

    #region constructors
    internal PdfBoolean(byte[] values)
    {
        // Only a one-byte payload is accepted; an empty or longer array throws.
        if (values.Length != 1)
            throw new ArgumentException("byte array has invalid length");
        this.value = values[0];
    }

    private PdfBoolean(bool value)
    {
        this.value = value ? (byte)0xff : (byte)0;
    }
    #endregion

    #region properties
    internal static readonly PdfBoolean False = new PdfBoolean(false);
    internal static readonly PdfBoolean True = new PdfBoolean(true);

    internal bool GetValue() { return value != 0; }
    #endregion

    #region methods
    internal override void WriteTo(TlvWriter Report)
    {
        byte[] vl = new byte[1];
        vl[0] = this.value;
        // Writes the stored byte unchanged under tag 1, so a value read in as 0x01 is written back
        // as 0x01, not 0xff.
        Report.WriteBytes(1, vl);
    }

    protected override bool IsEqualTo(EncodedValue obj)
    {
        PdfBoolean r = obj as PdfBoolean;
        if (r == null)
            return false;
        return GetValue() == r.GetValue();
    }

    public override int ContentLength()
    {
        return GetValue().GetHashCode();
    }

    public override string ToString()
    {
        if (GetValue())
            return "PdfBoolean: True";
        return "PdfBoolean: False";
    }

    /// <summary>
    ///cast bool
    /// </summary>
    internal static PdfBoolean GetInstance(object obj )
    {
        // A null argument returns null; anything that is neither null nor a PdfBoolean throws.
        if(obj == null || obj is PdfBoolean)
            return (PdfBoolean) obj;
        throw new ArgumentException("illegal object in getInstance");
    }
    #endregion
}
