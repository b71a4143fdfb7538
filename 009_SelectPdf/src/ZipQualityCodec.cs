/// <summary>
/// Handles only Pixels.ZIPQUALITY in both overrides and passes every other key to the base class.
/// Writing stores values[0].qxm() in the chunk's adbq and succeeds when adbr &amp; 2 is 0 or
/// adbp.ygx(adbq, 0) returns 0; reading returns adbq in a one-element array.
/// </summary>
internal sealed class ZipQualityCodec : DecodeOptions
{
	public override bool __n3496aeffce24d363e2177d38(PdmDecoder decoder, Pixels pixels, CodecValue[] values)
	{
		QualityOptions options = decoder.Chunk as QualityOptions;
		if (pixels != Pixels.ZIPQUALITY)
		{
			return base.__n3496aeffce24d363e2177d38(decoder, pixels, values);
		}
		options.adbq = values[0].qxm();
		bool accepted = (options.adbr & 2) == 0 || options.adbp.ygx(options.adbq, 0) == 0;
		return accepted;
	}

	public override CodecValue[] __n3496aeffce24d363e2177d38(PdmDecoder decoder, Pixels pixels)
	{
		QualityOptions options = decoder.Chunk as QualityOptions;
		if (pixels != Pixels.ZIPQUALITY)
		{
			return base.__n3496aeffce24d363e2177d38(decoder, pixels);
		}
		CodecValue[] array = new CodecValue[1];
		object quality = options.adbq;
		array[0].qxi(quality);
		return array;
	}
}
