/*
 * Write-only stream that passes written bytes through a ZStream2 codec, deflating or inflating,
 * and writes the codec's output to the base stream in chunks of up to 4096 bytes. The direction is
 * fixed at construction. Write feeds the caller's buffer to the codec and loops until all input is
 * consumed and the output buffer was not filled. Drain repeats that loop with flush mode 4 and
 * then flushes the base stream. Finish ends the codec and drops it.
 */
using System;
using System.IO;

internal partial class CompressionStream : System.IO.Stream {
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	protected ZStream2 codec;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	protected int flushMode;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	protected bool compress;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	protected System.IO.Stream baseStream;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	protected bool finished;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	protected byte[] outputBuffer = new byte[4096];
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	protected byte[] singleByte = new byte[1];
	public CompressionStream(System.IO.Stream stream, ZStream2 codec) {
		if (codec == null) {
			codec = new ZStream2();
		}
		// A codec with neither decoder nor engine is first set up with InflateDefault, and the
		// direction is then read from its resulting state.
		if (codec.Decoder == null && codec.Engine == null) {
			codec.InflateDefault();
		}
		baseStream = stream;
		// Compresses only when the codec has no decoder.
		compress = codec.Decoder == null;
		this.codec = codec;
	}
	/// <summary>
	/// Always compresses, passing level and wrap to the codec's deflate setup.
	/// </summary>
	public CompressionStream(System.IO.Stream stream, int level, bool wrap) {
		baseStream = stream;
		compress = true;
		codec = new ZStream2();
		codec.InitDeflateWrap(level, wrap);
	}
	private static ZStream2 CreateInflater(bool wrap) { ZStream2 inflater = new ZStream2(); inflater.InitInflateWithWrap(wrap); return inflater; }
	public sealed override bool CanRead { get { return false; } }
	public sealed override bool CanSeek { get { return false; } }
	public sealed override bool CanWrite { get { return !finished; } }
	protected override void Dispose(bool disposing) { if (disposing) {
			// CloseStream runs only on an explicit dispose while finished is false.
			if (finished) { return; }
			this.CloseStream();
		}
		base.Dispose(disposing); }
	/// <summary>
	/// Codec is set to null after it is ended and its buffers released, so any later call here
	/// returns at once.
	/// </summary>
	public virtual void Finish() { if (codec == null) { return; } if (compress) { codec.FinishDeflate(); } else { codec.EndInflate(); } codec.ReleaseBuffers(); codec = null; }
	public virtual void Drain() { do {
			codec.OutputBuffer = outputBuffer; codec.OutputOffset = 0;
			codec.AvailableOut = outputBuffer.Length;
			int status = compress ? codec.Deflate(4) : codec.Inflate(4);
			// Drain accepts status 0 or 1, while Write accepts only 0; any other status throws an
			// IOException carrying the codec's message.
			if (status != 1 && status != 0) {
				throw new System.IO.IOException((compress ? StringTable.Get(-1703357723) : StringTable.Get(-1703357714)) + StringTable.Get(-1703357700) + codec.Message);
			}
			// Output from this pass is the buffer length minus the space left; for example,
			// AvailableOut of 96 out of 4096 means 4000 bytes are written.
			int count = outputBuffer.Length - codec.AvailableOut;
			if (count > 0) {
				baseStream.Write(outputBuffer, 0, count);
			}
		} while (codec.AvailableIn > 0 || codec.AvailableOut == 0);
		Flush(); }
	public override void Flush() { baseStream.Flush(); }
	public virtual int GetFlushMode() { return flushMode; }
	public virtual void SetFlushMode(int mode) { flushMode = mode; }
	public sealed override long Length { get { throw new System.NotSupportedException(); } }
	public sealed override long Position { get { throw new System.NotSupportedException(); } set { throw new System.NotSupportedException(); } }
	public sealed override int Read(byte[] buffer, int offset, int count) { throw new System.NotSupportedException(); }
	public sealed override long Seek(long offset, System.IO.SeekOrigin origin) { throw new System.NotSupportedException(); }
	public sealed override void SetLength(long value) { throw new System.NotSupportedException(); }
	public virtual long GetTotalIn() { return codec.TotalIn; }
	public virtual long GetTotalOut() { return codec.TotalOut; }
	/// <summary>
	/// Zero-length writes return without touching the codec.
	/// </summary>
	public override void Write(byte[] buffer, int offset, int count) { if (count == 0) {
			return;
		}
		// The codec reads straight from the caller's buffer, and the loop below runs until
		// AvailableIn reaches 0.
		codec.InputBuffer = buffer;
		codec.InputOffset = offset;
		codec.AvailableIn = count;
		do {
			codec.OutputBuffer = outputBuffer; codec.OutputOffset = 0;
			codec.AvailableOut = outputBuffer.Length;
			if ((compress ? codec.Deflate(flushMode) : codec.Inflate(flushMode)) != 0) {
				throw new System.IO.IOException((compress ? StringTable.Get(-1703357723) : StringTable.Get(-1703357714)) + StringTable.Get(-1703357700) + codec.Message);
			}
			// Unlike Drain, this writes the chunk even when it is empty.
			baseStream.Write(outputBuffer, 0, outputBuffer.Length - codec.AvailableOut);
		} while (codec.AvailableIn > 0 || codec.AvailableOut == 0); }
	/// <summary>
	/// Routes a single byte through Write using a reused one-byte array.
	/// </summary>
	public override void WriteByte(byte value) { singleByte[0] = value; Write(singleByte, 0, 1); }
}
