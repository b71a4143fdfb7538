/*
 * Finishes a hash over inherited state and writes its eight 64-bit words as a 64-byte result. It
 * also holds display flags with some non-default values, and pairs a page placement with a label
 * and a second rectangle. WriteFrom both ends a digest and resets the state for the next one.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json.Serialization;
using System.Security.Cryptography;
using System.Windows.Forms;

internal sealed class BlockDigest : Sha512Digest
{
    [System.Runtime.CompilerServices.SpecialName]
    public override string ReadString()
    {
        return StringResolver.Decode(-75934194);
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override int ReadInt32()
    {
        // Matches the 64 bytes WriteFrom writes: eight words of eight bytes each.
        return 64;
    }

    public override int WriteFrom(byte[] output, int offset)
    {
        // Completes any pending input so the state words hold the final result before they are
        // read.
        FinishHash();
        // Each word is written big-endian at offset, offset+8 and so on up to offset+56, so output
        // needs at least offset+64 bytes.
        ByteUtilities.WriteUInt64BigEndian(GetStateA(), output, offset);
        ByteUtilities.WriteUInt64BigEndian(GetStateB(), output, offset + 8);
        ByteUtilities.WriteUInt64BigEndian(GetStateC(), output, offset + 16);
        ByteUtilities.WriteUInt64BigEndian(GetStateD(), output, offset + 24);
        ByteUtilities.WriteUInt64BigEndian(GetStateE(), output, offset + 32);
        ByteUtilities.WriteUInt64BigEndian(GetStateF(), output, offset + 40);
        ByteUtilities.WriteUInt64BigEndian(GetStateG(), output, offset + 48);
        ByteUtilities.WriteUInt64BigEndian(GetStateH(), output, offset + 56);
        // Resets the state so the same instance can start a new digest; without this, later input
        // would continue from the finished state.
        Flush();
        return 64;
    }

    /// <summary>
    /// Clears the base state first, then loads the eight fixed starting words.
    /// </summary>
    public override void Flush()
    {
        base.Flush();
        SetStateA(7640891576956012808ul);
        SetStateB(13503953896175478587ul);
        SetStateC(4354685564936845355ul);
        SetStateD(11912009170470909681ul);
        SetStateE(5840696475078001361ul);
        SetStateF(11170449401992604703ul);
        SetStateG(2270897969802886507ul);
        SetStateH(6620516959819538809ul);
    }
}

internal sealed class ViewOptions
{
    public bool Visible;
    public bool Wrap;
    public int MaxLines;
    public bool Bold;
    public int Alignment;
    public string FontName;
    public bool Underline;
    public bool Italic;
    public string Caption;
    /// <summary>
    /// Fields not set here stay false, 0 or null; these three start at non-default values, with
    /// SortIndex at -1.
    /// </summary>
    public System.Drawing.Size MinimumSize = System.Drawing.Size.Empty;
    public bool Enabled = true;
    public int SortIndex = -1;
}

internal sealed class TextRegion : PlacedItem
{
    private string label;
    /// <summary>
    /// Kept apart from the rectangle passed to the base constructor; both are stored exactly as
    /// given.
    /// </summary>
    private System.Drawing.RectangleF bounds;

    internal TextRegion(PdfPage4 page, System.Drawing.RectangleF rectangle, string label, System.Drawing.RectangleF bounds) : base(page, rectangle)
    {
        this.label = label;
        this.bounds = bounds;
    }

    public string GetLabel()
    {
        return label;
    }

    public System.Drawing.RectangleF GetBounds()
    {
        return bounds;
    }
}
