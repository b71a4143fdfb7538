/*
 * Reads a flags word, the tile width and height and a block of four shorts from the entropy
 * source, then checks that these values are sane. It decodes one wide bi-level bitmap that holds
 * every tile side by side, and cuts that bitmap into tiles of equal width. Until BuildStrips has
 * run, StripCount returns zero and Strips returns null.
 */
using System.IO;

internal sealed class TiledStripBuilder : ArrangementBase
{
	private int stripWidth;
	private int stripHeight;
	private int lastIndex;
	private BitImage[] strips;
	private int stripCount;
	private BitFlagsState flags = new BitFlagsState();
	private ArrayAllocator allocator = new ArrayAllocator();

	public TiledStripBuilder(DocumentLoader2 loader)
		: base(loader)
	{
	}

	internal int StripCount()
	{
		return stripCount;
	}

	public override void BuildStrips()
	{
		ReadFlags();
		stripWidth = EntropySource.ReadShort();
		stripHeight = EntropySource.ReadShort();
		short[] array = new short[4];
		EntropySource.ReadShortBlock(array);
		lastIndex = allocator.agdd(array);
		// An index of int.MaxValue is rejected because the tile count, lastIndex + 1, would
		// overflow.
		if (stripWidth <= 0 || stripHeight <= 0 || lastIndex < 0 || lastIndex == int.MaxValue)
		{
			throw new InvalidDataException("Invalid pattern dictionary dimensions.");
		}
		// The product is taken in long so that a large count times a large width cannot wrap
		// around. The packed bytes per row times the height must also fit in an int.
		long totalWidth = (long)(lastIndex + 1) * stripWidth;
		if (totalWidth > int.MaxValue || (totalWidth + 7) / 8 * stripHeight > int.MaxValue)
		{
			throw new InvalidDataException("Invalid pattern dictionary dimensions.");
		}
		bool useMmr = flags.GetValue(StringResolver.Decode(-75592460)) == 1;
		int template = flags.GetValue(StringResolver.Decode(-75592575));
		// These coder calls happen only on the non-MMR path.
		if (!useMmr)
		{
			Coder.zyp(template, null);
			Coder.zyp();
		}
		short[] offsetsX = new short[4];
		short[] offsetsY = new short[4];
		// The first reference pixel sits one tile width to the left in the same row. The other
		// three offsets are fixed.
		offsetsX[0] = (short)(0 - stripWidth);
		offsetsY[0] = 0;
		offsetsX[1] = -3;
		offsetsY[1] = -1;
		offsetsX[2] = 2;
		offsetsY[2] = -2;
		offsetsX[3] = -2;
		offsetsY[3] = -2;
		stripCount = lastIndex + 1;
		BitImage image = new BitImage(stripCount * stripWidth, stripHeight, Coder, Decoder, Stream2);
		image.FillAll(0);
		image.DecodeBitmap(useMmr, template, false, false, null, offsetsX, offsetsY, ChannelInfo.aijn() - 7);
		BitImage[] result = new BitImage[stripCount];
		// For example, with a width of 8 and 3 tiles, the crops start at x = 0, 8 and 16.
		int x = 0;
		for (int i = 0; i < stripCount; i++)
		{
			result[i] = image.Crop(x, 0, stripWidth, stripHeight);
			x += stripWidth;
		}
		strips = result;
	}

	internal BitImage[] Strips()
	{
		return strips;
	}

	private void ReadFlags()
	{
		short value = EntropySource.ReadShort();
		flags.SetFlags(value);
	}
}
