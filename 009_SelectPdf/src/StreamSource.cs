using System;
using System.IO;
/// <summary>
/// Hands out one wrapped stream, the same instance each time, and builds metadata from its
/// remaining bytes. Any failure is rethrown carrying only its message.
/// </summary>
internal sealed class StreamSource : IStreamProvider, IMetadataProvider
{
	private readonly LimitedStream stream;
	internal StreamSource(LimitedStream encoder)
	{
		this.stream = encoder;
	}
	public Stream OpenStream()
	{
		return stream;
	}
	public EncodedValue GetMetadata()
	{
		EncodedValue result = default;
		try
		{
			result = new PayloadWriter(stream.ReadRemaining());
		}
		catch (Exception ex)
		{
			throw new Exception(ex.Message);
		}
		return result;
	}
}
