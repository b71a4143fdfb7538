/*
 * Encrypts everything written to it with a BlockEncryptor that is keyed once in the constructor,
 * and passes the result straight to the wrapped stream; Finish adds no trailing data.
 */
using System;
using System.IO;

internal sealed class TransformWriteStream2
	: InnerStreamWrapper
{
	[System.Diagnostics.DebuggerBrowsable(
		System.Diagnostics.DebuggerBrowsableState.Never)]
	protected internal BlockEncryptor encoder;

	public TransformWriteStream2(Stream stream, byte[] key, int offset, int length)
		: base(stream)
    {
		encoder = new BlockEncryptor();
		encoder.Init(key, offset, length);
    }

    public override void Write(
		byte[]	buffer,
		int		offset,
		int		count)
	{
		// One scratch buffer of at most 4192 bytes is reused for every chunk, so a 10000-byte
		// write goes out as 4192, 4192 and 1616.
		byte[] output = new byte[ Math.Min(count, 4192) ];

		while (count > 0)
		{
			int chunk = Math.Min(count, output.Length);
			encoder.ProcessBytes(buffer, offset, chunk, output, 0);
			InnerStream.Write(output, 0, chunk);
			count -= chunk;
			offset += chunk;
		}
	}

    public override void Finish()
	{
	}
}
