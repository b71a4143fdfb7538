/*
 * Converts between bytes and hexadecimal text by delegating every call to one shared HexEncoder.
 * Its Encode turns each byte into two ASCII hex characters, and its Decode, DecodeString and
 * DecodeStrict turn hex back into bytes. DecodeBytes and DecodeRange produce hex, while
 * EncodeBytes reads hex. BytesToHex and BytesToHexRange encode through DecodeRange and then
 * convert the ASCII result to a string. Methods that return arrays collect output in a
 * MemoryStream; the stream variants write to the caller's stream and return the encoder's count.
 */
using System.IO;

/// <summary>
/// Converts binary to hex and visa versa
/// </summary>
internal sealed class HexCodec
{

    private static readonly HexEncoder encoder = new HexEncoder();

    /// <summary>
    /// Encode the input data producing a Hex encoded string.
    /// </summary>
    /// <returns>A string containing the Hex representation of the input.</returns>
    public static string BytesToHex(byte[] data)
    {
        // A null data throws NullReferenceException here, before anything is encoded.
        return BytesToHexRange(data, 0, data.Length);
    }

    /// <summary>
    /// Encode the input data producing a Hex encoded string.
    /// </summary>
    /// <returns>A string containing the Hex representation of the input.</returns>
    public static string BytesToHexRange(byte[] data, int off, int length)
    {
        byte[] result = DecodeRange(data, off, length);

        // The encoded output holds only ASCII hex digits, so an ASCII conversion yields the string
        // without loss.
        return TextEncoding.FromAsciiBytes(result);
    }

    /// <summary>
    /// Encode the input data producing a Hex encoded byte array.
    /// </summary>
    /// <param name="data">The byte array to encode</param>
    /// <returns>A byte array containing the Hex representation of the input.</returns>
    public static byte[] DecodeBytes(byte[] data)
    {
        return DecodeRange(data, 0, data.Length);
    }

    /// <summary>
    /// Encode the byte data producing a Hex encoded byte array.
    /// </summary>
    /// <param name="data">The byte array to encode</param>
    /// <param name="off">The start offset within the data array</param>
    /// <param name="length">The number of bytes to encode</param>
    /// <returns>A byte array containing the Hex representation of the input.</returns>
    public static byte[] DecodeRange(byte[] data, int off, int length)
    {
        // Capacity is set to the exact output size: each input byte becomes two characters, so 3
        // bytes give 6.
        MemoryStream bOut = new MemoryStream(length * 2);

        encoder.Encode(data, off, length, bOut);

        return bOut.ToArray();
    }

    /// <summary>
    /// Hex encode the input data writing it to the given output stream.
    /// </summary>
    public static int WriteBytesToStream(byte[] data, Stream outStream)
    {
        return encoder.Encode(data, 0, data.Length, outStream);
    }

    /// <summary>
    /// Hex encode the byte data writing it to the given output stream.
    /// </summary>
    public static int WriteRangeToStream(byte[] data, int off, int length, Stream outStream)
    {
        return encoder.Encode(data, off, length, outStream);
    }

    /// <summary>
    /// Decode the Hex encoded byte data.
    /// </summary>
    /// <returns>A byte array representing the decoded data.</returns>
    public static byte[] EncodeBytes(byte[] data)
    {
        // Two hex characters make one byte, and rounding up means 5 input characters reserve 3
        // bytes; the capacity is only a start, so the stream still grows if needed.
        MemoryStream bOut = new MemoryStream((data.Length + 1) / 2);

        encoder.Decode(data, 0, data.Length, bOut);

        return bOut.ToArray();
    }

    /// <summary>
    /// Decode the Hex encoded string data.
    /// </summary>
    /// <returns>A byte array representing the decoded data.</returns>
    public static byte[] ParseHex(string data)
    {
        // Uses the same halving of the character count as EncodeBytes, but the input is read from
        // a string.
        MemoryStream bOut = new MemoryStream((data.Length + 1) / 2);

        encoder.DecodeString(data, bOut);

        return bOut.ToArray();
    }

    /// <summary>
    /// Decode the Hex encoded string data writing it to the given output stream.
    /// </summary>
    public static int ParseHexToStream(string data, Stream outStream)
    {
        return encoder.DecodeString(data, outStream);
    }

    /// <summary>
    /// Decode the Hex encoded string returning the corresponding byte array.
    /// </summary>
    /// <returns>A byte array representing the decoded data.</returns>
    public static byte[] DecodeText(string data)
    {
        // DecodeStrict returns its own array, so no MemoryStream is needed here.
        return encoder.DecodeStrict(data, 0, data.Length);
    }

    /// <summary>
    /// Decode the Hex encoded string range returning the corresponding byte array.
    /// </summary>
    public static byte[] ParseHexRange(string data, int off, int length)
    {
        return encoder.DecodeStrict(data, off, length);
    }
}
