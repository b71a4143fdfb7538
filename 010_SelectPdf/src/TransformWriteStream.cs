/*
 * Encrypts everything written to it before passing it to the wrapped stream, using a
 * BufferedTransform built from a slice of the given key and a fresh random IV. The IV goes out
 * first, so the output is the IV followed by the ciphertext, and Finish flushes the last buffered
 * bytes.
 */
using System.IO;

internal sealed class TransformWriteStream : InnerStreamWrapper
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	protected internal BufferedTransform Transformer;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private bool finished;

	public TransformWriteStream(Stream stream, byte[] key, int offset, int length)
		: base(stream)
	{
		byte[] iv = RandomBytes.GenerateRandomBytes();
		// Only length bytes from offset are copied, so the transform holds its own key array.
		byte[] array = new byte[length];
		System.Array.Copy(key, offset, array, 0, length);
		Transformer = new BufferedTransform(true, array, iv);
		try
		{
			WriteBytes(iv);
		}
		catch (IOException innerException)
		{
			throw new CryptoException4(StringTable.GetString(-1702982105), innerException);
		}
	}

	public override void Write(byte[] buffer, int offset, int count)
	{
		byte[] array = Transformer.ProcessBytes(buffer, offset, count);
		// The transform may hold back a partial block and return nothing, in which case nothing is
		// written.
		if (array != null && array.Length != 0)
		{
			InnerStream.Write(array, 0, array.Length);
		}
	}

	public override void Finish()
	{
		// The flag makes the final flush happen once; later calls write nothing.
		if (!finished)
		{
			finished = true;
			byte[] array = Transformer.DoFinal();
			try
			{
				InnerStream.Write(array, 0, array.Length);
			}
			catch (IOException innerException)
			{
				throw new CryptoException4(StringTable.GetString(-1702982105), innerException);
			}
		}
	}
}
