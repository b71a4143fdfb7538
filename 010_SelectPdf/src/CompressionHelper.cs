/*
 * A static front end to one shared codec instance that compresses or expands byte arrays and text.
 * The buffered methods collect the codec output in a MemoryStream and return it as an array. They
 * wrap any IOException in a plain Exception whose message is a string-table prefix plus the
 * original message, and the original is kept as the inner exception. The To variants write
 * straight into the caller's stream, return the codec's integer result and let IOException pass
 * through unchanged.
 */
using System;
using System.IO;

sealed class CompressionHelper
{
    private static readonly IStreamWriter codec = new ceo();
    /// <summary>
    /// A null array fails on data.Length before the codec is reached.
    /// </summary>
    public static byte[] Pack(byte[] data)
    {
        global::System.IO.MemoryStream output = new global::System.IO.MemoryStream();
        try
        {
            codec.osa(data, 0, data.Length, output);
        }
        catch (global::System.IO.IOException e)
        {
            throw new global::System.Exception(StringTable.qdu(-1703399670) + e.Message, e);
        }

        return output.ToArray();
    }

    public static int PackTo(byte[] data, global::System.IO.Stream output)
    {
        return codec.osa(data, 0, data.Length, output);
    }

    public static byte[] Unpack(byte[] data)
    {
        global::System.IO.MemoryStream output = new global::System.IO.MemoryStream();
        try
        {
            codec.osb(data, 0, data.Length, output);
        }
        catch (global::System.IO.IOException e)
        {
            throw new global::System.Exception(StringTable.qdu(-1703399624) + e.Message, e);
        }

        return output.ToArray();
    }

    public static int UnpackTo(byte[] data, global::System.IO.Stream output)
    {
        return codec.osb(data, 0, data.Length, output);
    }

    public static byte[] PackText(string text)
    {
        global::System.IO.MemoryStream output = new global::System.IO.MemoryStream();
        try
        {
            codec.osa(text, output);
        }
        catch (global::System.IO.IOException e)
        {
            throw new global::System.Exception(StringTable.qdu(-1703399624) + e.Message, e);
        }

        return output.ToArray();
    }

    public static int PackTextTo(string text, global::System.IO.Stream output)
    {
        return codec.osa(text, output);
    }
}
