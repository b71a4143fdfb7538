/*
 * Holds a resource name and a payload. Decrypt loads the named resource through
 * ReflectionMapper.Instance.LoadWithFallback, passes it with the payload to HashUtilities.qdj and
 * returns that result.
 */
using System.Security;

internal sealed class EncodedResource
	: IPayloadSource
{
	private readonly string resourceName;
	private readonly byte[] data;

	internal EncodedResource(string name, byte[] content) {
		this.resourceName = name;
		this.data = content;
	}

	public byte[] Decrypt() {
		IByteBuffer buffer = ReflectionMapper.Instance.LoadWithFallback(this.resourceName);
		return HashUtilities.qdj(buffer, this.data);
	}
}
