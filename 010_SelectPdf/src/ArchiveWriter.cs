/*
 * Builds a compressed-data envelope from three nested BufferStream generators. The outer one
 * writes the compressed-data type, the middle one a version counter of 0 and an algorithm
 * identifier, and the inner one the encapsulated content type. Callers write plain bytes into the
 * returned stream, which sends them through a CompressionStream into the inner generator's raw
 * stream. Disposing that stream finishes compression and then closes the generators from inner to
 * outer.
 */
using System.Diagnostics;
using System.IO;

internal sealed class ArchiveWriter
{
  /// <summary>
  /// Stays 0 until SetCompressionLevel is called, and is passed to ArchiveFormat.Open for every
  /// later stream.
  /// </summary>
  private int compressionLevel;

  public void SetCompressionLevel(int level)
  {
    this.compressionLevel = level;
  }

  /// <summary>
  /// Uses the identifier of Defaults.DataType as the encapsulated content type.
  /// </summary>
  public Stream EncryptWithDefaultKey(Stream output, string compressionType)
  {
    return this.EncryptStream(output, Defaults.DataType.GetIdentifier(), compressionType);
  }

  public Stream EncryptStream(Stream output, string contentType, string compressionType)
  {
    BufferStream outerGenerator = new BufferStream(output);
    outerGenerator.AddObject(Defaults.CompressedDataType);
    // Each generator writes into the raw stream of the one outside it, so the inner content lands
    // inside the middle structure, and that in turn inside the outer one.
    BufferStream contentGenerator = new BufferStream(outerGenerator.GetRawOutputStream(), 0, true);
    contentGenerator.AddObject(new Counter(0));
    contentGenerator.AddObject(new AlgorithmIdentifier2(new ObjectIdentifier2(StringTable.Get(-1703192529))));
    BufferStream encapsulatedGenerator = new BufferStream(contentGenerator.GetRawOutputStream());
    encapsulatedGenerator.AddObject(new ObjectIdentifier2(contentType));
    return new ChainedStream(
      new CompressionStream(ArchiveFormat.Open(encapsulatedGenerator.GetRawOutputStream(), 0, true, this.compressionLevel), -1),
      outerGenerator,
      contentGenerator,
      encapsulatedGenerator);
  }

  private sealed class ChainedStream : ByteWriter
  {
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private CompressionStream compressor;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private BufferStream outerGenerator;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private BufferStream contentGenerator;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private BufferStream encapsulatedGenerator;

    internal ChainedStream(CompressionStream compressor, BufferStream outerGenerator, BufferStream contentGenerator, BufferStream encapsulatedGenerator)
    {
      this.compressor = compressor;
      this.outerGenerator = outerGenerator;
      this.contentGenerator = contentGenerator;
      this.encapsulatedGenerator = encapsulatedGenerator;
    }

    public override void WriteByte(byte value)
    {
      this.compressor.WriteByte(value);
    }

    public override void Write(byte[] buffer, int offset, int count)
    {
      this.compressor.Write(buffer, offset, count);
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing)
      {
        // The compressor is disposed first so its last bytes reach the inner generator before that
        // generator closes. Closing the outer generators earlier would end their structures before
        // the inner content was complete.
        ListFactory.Dispose(this.compressor);
        this.encapsulatedGenerator.Close();
        this.contentGenerator.Close();
        this.outerGenerator.Close();
      }
      base.Dispose(disposing);
    }
  }
}
