/*
 * Event data carrying a buffer size; SetBufferSize rejects zero or negative values, so the size
 * reads as zero only until first set.
 */
using System;
using System.Diagnostics;

#nullable enable
internal sealed class BufferSizeEventArgs : EventArgs
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  private int bufferSize;

  public int BufferSize()
  {
    return this.bufferSize;
  }

  public void SetBufferSize(int size)
  {
    if (size <= 0)
      throw new ArgumentOutOfRangeException(StringResolver.Decode(-75949857));
    this.bufferSize = size;
  }
}
