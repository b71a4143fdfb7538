/*
 * Holds text made of two-byte characters read high byte first, compares instances by exact text,
 * and writes the same bytes back under tag 30.
 */
using System;

internal sealed class EncodedText : NamedItem2
{
    private string text;

    internal EncodedText(byte[] binaryString)
    {
        if (binaryString == null)
            throw new ArgumentNullException(StringResolver.Decode(-75931795));
        // The length is halved with truncation, so a trailing odd byte is dropped: the bytes
        // {0x00, 0x41, 0x7F} give the single character 0x0041.
        char[] charArray = new char[binaryString.Length / 2];
        for (int i = 0; i != charArray.Length; i++)
        {
            charArray[i] = (char)((binaryString[2 * i] << 8) | (binaryString[2 * i + 1] & 255));
        }
        text = new string(charArray);
    }

    public override string GetDescription()
    {
        return text;
    }

    protected override bool IsEqualTo(EncodedValue obj)
    {
        if (!(obj is EncodedText objNameString))
            return false;
        return text.Equals(objNameString.text);
    }

    internal override void WriteTo(TlvWriter stream)
    {
        // since this is Unicode string, we need to convert it into byte array.
        char[] charArray = text.ToCharArray();
        byte[] binaryArray = new byte[charArray.Length * 2];
        for (int i = 0; i != charArray.Length; i++)
        {
            // Writing the high byte first is the inverse of the constructor, so reading and then
            // writing round-trips any even-length input.
            binaryArray[2 * i] = (byte)(charArray[i] >> 8);
            binaryArray[2 * i + 1] = (byte)(charArray[i]);
        }
        stream.WriteBytes(30, binaryArray);
    }
}
