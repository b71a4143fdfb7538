/*
 * Compresses and decompresses zlib-format data from byte arrays, ASCII text or streams, always
 * returning a new MemoryStream or array. The byte and text helpers wrap their input in a
 * MemoryStream, pass it to CompressStream or DecompressStream, read the result out and dispose
 * both streams. DecompressStream has a fallback: on one specific inflater error it retries with
 * the framework DeflateStream.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Runtime.CompilerServices;
using System.Text;

#nullable enable
internal sealed class FlateCompressor : CodecBase
{
  private static string flateFilterName = global::FilterName.FlateDecode.ToString();
  private CompressionLevel compressionLevel;

  public FlateCompressor()
  {
    this.compressionLevel = global::CompressionLevel.Normal;
  }

  /// <summary>
  /// Chaining to the default constructor first sets Normal, which the given level then replaces.
  /// </summary>
  public FlateCompressor(CompressionLevel level)
    : this()
  {
    this.compressionLevel = level;
  }

  [SpecialName]
  public string FilterName()
  {
    return FlateCompressor.flateFilterName;
  }

  [SpecialName]
  public CompressionFormat CompressionFormat()
  {
    return global::CompressionFormat.Zlib;
  }

  public Encoding TextEncoding()
  {
    return Encoding.ASCII;
  }

  public CompressionLevel CompressionLevel()
  {
    return this.compressionLevel;
  }

  public void SetCompressionLevel(CompressionLevel level)
  {
    if (this.compressionLevel == level)
      return;
    this.compressionLevel = level;
  }

  public byte[] CompressBytes(byte[] data)
  {
    if (data == null)
      throw new Exception(StringResolver.Decode(-75901179));
    byte[] numArray = null;
    MemoryStream memoryStream = new MemoryStream(data);
    try
    {
      Stream Stream = this.CompressStream(memoryStream);
      try
      {
        numArray = DrawingHelpers.ReadStreamBytes(Stream);
      }
      finally
      {
        if (Stream != null)
          Stream.Dispose();
      }
    }
    finally
    {
      memoryStream.Dispose();
    }
    return numArray;
  }

  public Stream CompressStream(Stream input)
  {
    if (input == null)
      throw new Exception(StringResolver.Decode(-75901179));
    MemoryStream memoryStream = new MemoryStream();
    // The cast maps the level onto DeflateOptions by underlying numeric value, so the two enums
    // must keep matching values.
    DeflateOptions options = (DeflateOptions) this.CompressionLevel();
    DeflateCompressor compressor = new DeflateCompressor(memoryStream, options, false);
    // The buffer is sized from Length and filled from position 0, so the input must be seekable
    // and its current position is ignored.
    byte[] inputBuffer = new byte[input.Length];
    input.Position = 0L;
    input.Read(inputBuffer, 0, inputBuffer.Length);
    compressor.ajar(inputBuffer, 0, inputBuffer.Length, true);
    return memoryStream;
  }

  public byte[] CompressText(string text)
  {
    if (text == null)
      throw new Exception(StringResolver.Decode(-75901179));
    byte[] numArray = null;
    // Encoding is ASCII, so characters outside 0 to 127 become '?' before compression.
    MemoryStream memoryStream = new MemoryStream(this.TextEncoding().GetBytes(text));
    try
    {
      Stream Stream = this.CompressStream(memoryStream);
      try
      {
        numArray = DrawingHelpers.ReadStreamBytes(Stream);
      }
      finally
      {
        if (Stream != null)
          Stream.Dispose();
      }
    }
    finally
    {
      memoryStream.Dispose();
    }
    return numArray;
  }

  public byte[] DecompressText(string text)
  {
    if (text == null)
      throw new Exception(StringResolver.Decode(-75901179));
    byte[] numArray = null;
    MemoryStream memoryStream = new MemoryStream(this.TextEncoding().GetBytes(text));
    try
    {
      Stream Stream = this.DecompressStream(memoryStream);
      try
      {
        numArray = DrawingHelpers.ReadStreamBytes(Stream);
      }
      finally
      {
        if (Stream != null)
          Stream.Dispose();
      }
    }
    finally
    {
      memoryStream.Dispose();
    }
    return numArray;
  }

  public byte[] DecompressBytes(byte[] data)
  {
    if (data == null)
      throw new Exception(StringResolver.Decode(-75901179));
    // An empty array is returned as the same instance, not a copy.
    if (data.Length == 0)
      return data;
    byte[] numArray = null;
    MemoryStream memoryStream = new MemoryStream(data);
    try
    {
      Stream Stream = this.DecompressStream(memoryStream);
      try
      {
        numArray = DrawingHelpers.ReadStreamBytes(Stream);
      }
      finally
      {
        if (Stream != null)
          Stream.Dispose();
      }
    }
    finally
    {
      memoryStream.Dispose();
    }
    return numArray;
  }

  public Stream DecompressStream(Stream input)
  {
    if (input == null)
      throw new Exception(StringResolver.Decode(-75901179));
    MemoryStream memoryStream = new MemoryStream();
    Inflater inflater = new Inflater(input);
    // The inflater is drained 32 bytes at a time until Read returns zero.
    byte[] buffer = new byte[32];
    try
    {
      int count;
      while ((count = inflater.Read(buffer, 0, buffer.Length)) > 0)
        memoryStream.Write(buffer, 0, count);
    }
    catch (Exception ex)
    {
      // Only this one message triggers the fallback; any other exception is rethrown unchanged.
      if (ex.Message == StringResolver.Decode(-75902359))
      {
        try
        {
          // Rewinding and skipping two bytes drops the zlib header, since DeflateStream reads raw
          // deflate data; leaveOpen true keeps input open for the caller.
          input.Position = 0L;
          input.ReadByte();
          input.ReadByte();
          using (Stream stream = new DeflateStream(input, CompressionMode.Decompress, true))
          {
            byte[] numArray = new byte[4096];
            // A fresh stream discards whatever the inflater wrote before failing, so the output
            // holds only the fallback's bytes.
            memoryStream = new MemoryStream();
            int count;
            while ((count = stream.Read(numArray, 0, 4096)) > 0)
              memoryStream.Write(numArray, 0, count);
          }
        }
        catch
        {
        }
      }
      else
        throw;
    }
    // If the fallback also fails, the error is swallowed and whatever was written so far is
    // returned.
    return memoryStream;
  }
}
