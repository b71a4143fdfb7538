/*
 * Sets up a cipher once with a key, initialisation vector and direction, then processes data fed
 * in pieces. ProcessBytes returns the output produced so far, and DoFinal returns what remains.
 */
using System;

/// <summary>
/// Wrapper around a buffered block cipher providing encryption or decryption.
/// </summary>
internal sealed class BufferedTransform
{
	private BufferedCipher cypher;

	public BufferedTransform(bool encode, byte[] key, byte[] iv)
	{
		IDigestWriter mode = new CipherModeWrapper(new CipherEngine());
		cypher = new BufferedCipher(mode);
		ParametersWithIv parameters = new ParametersWithIv(new KeyParameter(key), iv);
		cypher.gzj(encode, parameters);
	}

	public byte[] ProcessBytes(byte[] bytes, int offset, int length)
	{
		// The output buffer is sized by gzk(length); a result of zero or less yields an empty
		// array.
		int num = cypher.gzk(length);
		byte[] array;
		if (num > 0)
		{
			array = new byte[num];
		}
		else
		{
			array = new byte[0];
		}
		cypher.gzj(bytes, offset, length, array, 0);
		return array;
	}

	public byte[] DoFinal()
	{
		int num;
		byte[] array = new byte[cypher.gzj(0)];
		try
		{
			num = cypher.gzj(array, 0);
		}
		catch (Exception)
		{
			// If the final call throws, the zero-filled buffer sized by gzj(0) is returned
			// instead.
			return array;
		}
		// Trims to the count the final call reported.
		if (num != array.Length)
		{
			byte[] array3 = new byte[num];
			Array.Copy(array, 0, array3, 0, num);
			return array3;
		}
		return array;
	}
}
