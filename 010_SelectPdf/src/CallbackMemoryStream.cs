/*
 * A MemoryStream that copies its contents into an IStringStream through a private ByteWriter
 * adapter. The adapter forwards every single-byte and block write to the target unchanged.
 */
using System.Diagnostics;

internal sealed class CallbackMemoryStream : System.IO.MemoryStream
{
  internal void ExportTo(IStringStream target)
  {
    StreamReader.Copy(this, new CallbackMemoryStream.CallbackStream(target));
  }

  private sealed class CallbackStream : ByteWriter
  {
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private readonly IStringStream target;

    internal CallbackStream(IStringStream target)
    {
      this.target = target;
    }

    public override void WriteByte(byte value)
    {
      this.target.WriteByte(value);
    }

    public override void Write(byte[] buffer, int offset, int count)
    {
      this.target.Write(buffer, offset, count);
    }
  }
}
