/*
 * Wraps a non-null string and turns it into ASCII bytes, which back both the encoded form and the
 * tagged value written through a TlvWriter.
 */
using System;

internal sealed class AsciiText : NamedItem2
{
    private string _text;

    internal AsciiText(string text)
    {
        if (text == null)
        {
            throw new ArgumentNullException("text");
        }

        _text = text;
    }

    internal byte[] GetEncodedBytes()
    {
        return Encode(GetAsciiBytes());
    }

    ///<inheritdoc/>
    public override string GetDescription()
    {
        return _text;
    }

    public byte[] GetAsciiBytes()
    {
        // Encoding.ASCII replaces each non-ASCII character with '?', so "é" and "?" give the same
        // bytes.
        return System.Text.Encoding.ASCII.GetBytes(_text);
    }

    internal override void WriteTo(TlvWriter writer)
    {
        writer.WriteBytes(19, GetAsciiBytes());
    }

    ///<inheritdoc/>
    protected override bool IsEqualTo(EncodedValue obj)
    {
        var byteString = obj as AsciiText;

        if (byteString == null)
        {
            return false;
        }

        // Compares the stored strings ordinally and case-sensitively.
        return _text.Equals(byteString._text);
    }
}
