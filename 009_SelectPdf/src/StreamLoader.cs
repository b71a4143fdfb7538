/*
 * Exposes a fixed-length source either as a new wrapping stream on each OpenStream call or as its
 * whole content in memory. GetMetadata opens such a wrapper, drains it into a MemoryStream and
 * wraps the resulting array.
 */
using System;
using System.IO;

/// <summary>
/// Loads the content of a stream
/// </summary>
internal sealed class StreamLoader : IStreamProvider, IMetadataProvider
{
	private DefiniteLengthStream _source;

	internal StreamLoader(DefiniteLengthStream source)
	{
		_source = source;
	}

	/// <summary>
	/// Gets a Stream of the content
	/// </summary>
	/// <returns></returns>
	public Stream OpenStream()
	{
		return new ChainedStream(_source);
	}

	/// <summary>
	/// Gets the content as bytes
	/// </summary>
	/// <returns></returns>
	public EncodedValue GetMetadata()
	{
		try
		{
			return new ChunkedBytes(ReadAllBytes(OpenStream()));
		}
		catch (IOException e)
		{
			// An IOException is rethrown as a plain Exception carrying only its text, so callers
			// can't catch it by its original type.
			throw new Exception(e.ToString());
		}
	}

	internal byte[] ReadAllBytes(Stream input)
	{
		MemoryStream output = new MemoryStream();
		CopyStream(input, output);
		return output.ToArray();
	}

	private void CopyStream(Stream input, Stream output)
	{
		byte[] buffer = new byte[512];
		int read;
		// Read returning 0 ends the copy; short reads are written as they come.
		while ((read = input.Read(buffer, 0, buffer.Length)) > 0)
		{
			output.Write(buffer, 0, read);
		}
	}
}
