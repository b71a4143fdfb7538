/// <summary>
/// Keeps a KeyMaterial and bytes read once from a ByteSource; GetPayload hands out a clone, and
/// WriteTo passes both values to hdv.
/// </summary>
sealed class EncodedBlob : ExtensionBase
{
	private readonly KeyMaterial font;
	private readonly byte[] cids;

	internal EncodedBlob(KeyMaterial font, ByteSource cids)
	{
		this.font = font;
		this.cids = cids.ljk();
	}

	public KeyMaterial GetKeyMaterial()
	{
		return font;
	}

	public byte[] GetPayload()
	{
		return (byte[])cids.Clone();
	}

	public override void WriteTo(ByteWriter2 writer)
	{
		writer.hdv(font, cids, true);
	}
}
