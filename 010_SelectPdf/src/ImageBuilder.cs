/*
 * Builds a reduced copy of an 8-bit image. Pixel data that qualifies is mapped to paletteSize
 * evenly spaced levels through a 256-entry table and then deflated. The result is stored on the
 * object from image.adql(), with two entries removed and aeth set to aeub. ReducePalette returns
 * null whenever a precondition fails, and IsSmaller compares a candidate's computed size against a
 * limit taken from the original.
 */
using System;
using System.Collections.Generic;
using System.IO;
sealed class ImageBuilder : BuilderBase
{
	private readonly IDictionary<ImageFormat, IConverter> converters;

	private ImageOptions options;
	private int paletteSize = 32;

	public ImageBuilder(
		IDictionary<ImageFormat, IConverter> mo)
	{
		// The given map is copied, so later changes by the caller don't reach this builder.
		if (mo == null)
		{
			converters = new Dictionary<ImageFormat, IConverter>();
		}
		else
		{
			converters = new Dictionary<ImageFormat, IConverter>(mo);
		}
	}
	public ImageBuilder WithPaletteSize(int size)
	{
		paletteSize = size;
		return this;
	}
	private static ImageOptions CreateDefaultOptions()
	{
		return new ImageOptions();
	}
	public ImageOptions GetOptions()
	{
		ImageOptions result = this.options;
		if (result == null)
		{
			result = CreateDefaultOptions();
		}
		return result;
	}
	public ImageBuilder WithOptions(ImageOptions value)
	{
		this.options = value;
		return this;
	}
	private static bool IsSmaller(
		ElementWrapper3	original,
		ElementWrapper3	candidate,
		Context	context)
	{
		AttributeNode	node = original.lqq();
		long	limit;

		// The original's stored aeym number is the limit when adqk() is false and both adqh() and
		// aeym are present; otherwise the limit is its computed size.
		limit = node.adqk()
		     || node.adqh() == null
		     || node.aagw(AttributeKey.aeym) == null
				 ?	SizeCalculator.idl(original, context)
				 : original.lqq().aagw(AttributeKey.aeym).idb();

		return SizeCalculator.idl(candidate, context) < limit;
	}

	private AttributeNode ReducePalette(
		AttributeNode	image)
	{
		int levels = paletteSize;
		// The table divides by levels − 1, so fewer than two levels are refused, along with more
		// than 256.
		if(levels < 2 || levels > 256)
		{
			return null;
		}

		if (!AttributeKey.aeqi.Equals(image.aagx(AttributeKey.aeoq)))
		{
			return null;
		}

		NumberValue bits = (NumberValue)image.aagw(AttributeKey.aema);
		if(bits == null || bits.idc() != 8)
		{
			return null;
		}

		NumberValue width = (NumberValue)image.aagw(AttributeKey.afoj);
		NumberValue height = (NumberValue)image.aagw(AttributeKey.aewc);

		if(width == null || height == null)
		{
			return null;
		}

		if(image.tja(new AttributeKey(StringTable.qdu(-1702918599))) != null ||
		    image.tja(AttributeKey.afir) != null ||
		    image.tja(AttributeKey.aepr) != null)
		{
			return null;
		}

		long cols = width.idb();
		long rows = height.idb();

		if(cols < 32 || rows < 32)
		{
			return null;
		}
		byte[] data = image.tiv(true);
		// Exactly one byte per pixel is required; for example, 100 × 50 needs 5000 bytes.
		if(data == null || data.Length != cols * rows)
		{
			return null;
		}
		int	i;
		byte[]	lut = new byte[256];
		for(i = 0; i < 256; ++i)
		{
			// With 32 levels, input 200 maps to level 200 × 32 / 256 = 25 and to output 25 × 255 /
			// 31 = 205.
			int level = i * levels / 256;
			if (level > levels - 1)
			{
				level = levels - 1;
			}
			lut[i] = (byte)(level * 255 / (levels - 1));
		}

		byte[]	mapped = new byte[data.Length];
		int	j;
		for(j = 0; j < data.Length; ++j)
		{
			mapped[j] = lut[data[j] & 0xff];
		}
		MemoryStream	output = new MemoryStream();
		DeflateWriter	writer = new DeflateWriter(output);
		writer.Write(mapped, 0, mapped.Length);
		writer.Dispose();
		byte[]	compressed = output.ToArray();

		AttributeNode	result = (AttributeNode)image.adql();

		result.aagr(AttributeKey.aeps);
		result.aagr(AttributeKey.aeym);
		result.tiv(compressed);

		result.aagt(AttributeKey.aeth, AttributeKey.aeub);
		return result;
	}
}
