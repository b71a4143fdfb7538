/*
 * Carries the shared state of a zlib compression or decompression run. The caller sets the input
 * and output buffers with their offsets and available counts, then calls Inflate or Deflate
 * repeatedly while the engine moves those fields forward and adds to the running totals. Inflate
 * calls go through an Inflater and deflate calls through a DeflateState. Each must be initialized
 * first, and any call made without it returns -2. FlushPending and ReadPendingInput are the
 * engine's helpers for moving bytes out of its pending buffer and in from the caller's input.
 */
using System;

internal sealed class ZStream2
{
  public byte[] InputBuffer;
  public int InputOffset;
  public int AvailableIn;
  public long TotalIn;
  public byte[] OutputBuffer;
  public int OutputOffset;
  public int AvailableOut;
  public long TotalOut;
  public string Message;
  internal DeflateState Engine;
  internal Inflater Decoder;
  internal int Status;
  public long Crc;
  internal Checksum CrcCalculator = new Checksum();

  public ZStream2()
  {
  }

  public int InflateDefault()
  {
    // 15 window bits is the largest zlib window.
    return this.InitInflateWindow(15);
  }

  public int InitInflateWithWrap(bool noWrap)
  {
    return this.InitInflate(15, noWrap);
  }

  public int InitInflateWindow(int windowBits)
  {
    return this.InitInflate(windowBits, false);
  }

  public int InitInflate(int windowBits, bool noWrap)
  {
    this.Decoder = new Inflater();
    // Following the zlib convention, negative window bits select raw data with no header or
    // trailer.
    return this.Decoder.InflateInit(this, noWrap ? -windowBits : windowBits);
  }

  public int Inflate(int flush)
  {
    if (this.Decoder == null)
    {
      return -2;
    }
    return this.Decoder.Inflate(this, flush);
  }

  public int EndInflate()
  {
    if (this.Decoder == null)
    {
      return -2;
    }
    int result = this.Decoder.InflateEnd(this);
    // The decoder is cleared so that a second EndInflate, or any later inflate call, returns -2
    // instead of touching a finished decoder.
    this.Decoder = null;
    return result;
  }

  public int InflateSync()
  {
    if (this.Decoder == null)
    {
      return -2;
    }
    return this.Decoder.Sync(this);
  }

  public int InflateInto(byte[] dictionary, int length)
  {
    if (this.Decoder == null)
    {
      return -2;
    }
    return this.Decoder.SetDictionary(this, dictionary, length);
  }

  public int InitDeflateWindow(int level)
  {
    return this.InitDeflateLevel(level, 15);
  }

  public int InitDeflateWrap(int level, bool noWrap)
  {
    return this.InitDeflateFull(level, 15, noWrap);
  }

  public int InitDeflateLevel(int level, int bits)
  {
    return this.InitDeflateFull(level, bits, false);
  }

  public int InitDeflateFull(int level, int bits, bool noWrap)
  {
    this.Engine = new DeflateState();
    return this.Engine.DeflateInit(this, level, noWrap ? -bits : bits);
  }

  public int Deflate(int flush)
  {
    if (this.Engine == null)
    {
      return -2;
    }
    return this.Engine.Deflate(this, flush);
  }

  public int FinishDeflate()
  {
    if (this.Engine == null)
    {
      return -2;
    }
    int result = this.Engine.End();
    // The engine is cleared so that later deflate calls return -2.
    this.Engine = null;
    return result;
  }

  public int DeflateWithFlush(int level, int strategy)
  {
    if (this.Engine == null)
    {
      return -2;
    }
    return this.Engine.SetParams(this, level, strategy);
  }

  public int DeflateInto(byte[] dictionary, int length)
  {
    if (this.Engine == null)
    {
      return -2;
    }
    return this.Engine.SetDictionary(this, dictionary, length);
  }

  internal void FlushPending()
  {
    int length = this.Engine.Pending;
    // Copies at most the free output space. With 300 bytes pending and 256 available, 256 are
    // copied, and 44 stay pending with PendingOut moved forward by 256.
    if (length > this.AvailableOut)
    {
      length = this.AvailableOut;
    }
    if (length == 0)
    {
      return;
    }
    Array.Copy(this.Engine.PendingBuffer, this.Engine.PendingOut, this.OutputBuffer, this.OutputOffset, length);
    this.OutputOffset += length;
    this.Engine.PendingOut += length;
    this.TotalOut += length;
    this.AvailableOut -= length;
    this.Engine.Pending -= length;
    if (this.Engine.Pending == 0)
    {
      // Once the pending buffer is drained, the read position goes back to 0 so the next output
      // starts at the front of the buffer.
      this.Engine.PendingOut = 0;
    }
  }

  internal int ReadPendingInput(byte[] buffer, int start, int size)
  {
    // Takes the smaller of the available input and the requested size, and returns 0 without
    // changes when either is zero.
    int length = this.AvailableIn;
    if (length > size)
    {
      length = size;
    }
    if (length == 0)
    {
      return 0;
    }
    this.AvailableIn -= length;
    // The checksum is updated only when the engine writes a header, and it covers the same bytes
    // that are copied next. This reads Engine, so it only works while deflating.
    if (this.Engine.NoHeader == 0)
    {
      this.Crc = this.CrcCalculator.Update(this.Crc, this.InputBuffer, this.InputOffset, length);
    }
    Array.Copy(this.InputBuffer, this.InputOffset, buffer, start, length);
    this.InputOffset += length;
    this.TotalIn += length;
    return length;
  }

  public void ReleaseBuffers()
  {
    // Drops the buffer and checksum references. CrcCalculator is null afterwards, so
    // ReadPendingInput can no longer update the checksum.
    this.InputBuffer = null;
    this.OutputBuffer = null;
    this.Message = null;
    this.CrcCalculator = null;
  }
}
