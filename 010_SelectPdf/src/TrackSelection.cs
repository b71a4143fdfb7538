/*
 * Copies a font descriptor's attribute dictionary into a TrackSelection. Each numeric metric that
 * is present goes to its setter, and the bounding box is put into lower-left and upper-right
 * order. Two flag bits turn on fixed pitch and force bold, and the first embedded font-file stream
 * found is kept. A key that is absent leaves the target's current value unchanged, so one target
 * can take several dictionaries.
 */
using System;

internal sealed class TrackSelection : FileSource, IMatrixSource
{
	private AttributeNode primaryValue;
	private AttributeKey currentKey;
	private AttributeKey secondaryKey;
	private int streamIndex;

	public AttributeNode GetPrimaryValue()
	{
		return primaryValue;
	}

	public AttributeKey GetCurrentKey()
	{
		return currentKey;
	}

	public AttributeKey GetSecondaryKey()
	{
		return secondaryKey;
	}

	public override bool IsOptionSupported(string name)
	{
		return false;
	}

	public int GetStreamIndex()
	{
		return streamIndex;
	}

	/// <summary>
	/// Applies only the entries present; with null attributes it logs a warning and returns without
	/// touching the target.
	/// </summary>
	internal static void ApplyConfiguration(TrackSelection target, AttributeSet attributes)
	{
		if (attributes == null)
		{
			LogFactory.GetLogger(typeof(CharTableHelper)).Warn(StringTable.GetString(-1702972649));
			return;
		}

		NumberValue number = attributes.GetNumber(AttributeKey.Ascent);
		if (number != null)
		{
			target.SetAscent(number.IntValue());
		}
		number = attributes.GetNumber(AttributeKey.Descent);
		if (number != null)
		{
			target.SetDescent(number.IntValue());
		}
		number = attributes.GetNumber(AttributeKey.CapHeight);
		if (number != null)
		{
			target.SetCapHeight(number.IntValue());
		}
		number = attributes.GetNumber(AttributeKey.XHeight);
		if (number != null)
		{
			target.SetXHeight(number.IntValue());
		}
		number = attributes.GetNumber(AttributeKey.ItalicAngle);
		if (number != null)
		{
			target.SetItalicAngle(number.IntValue());
		}
		number = attributes.GetNumber(AttributeKey.StemV);
		if (number != null)
		{
			target.SetStemV(number.IntValue());
		}
		number = attributes.GetNumber(AttributeKey.StemH);
		if (number != null)
		{
			target.SetStemH(number.IntValue());
		}
		number = attributes.GetNumber(AttributeKey.FontWeight);
		if (number != null)
		{
			target.SetFontWeight(number.IntValue());
		}
		number = attributes.GetNumber(AttributeKey.MissingWidth);
		if (number != null)
		{
			// MissingWidth is kept in streamIndex and read back through GetStreamIndex.
			target.streamIndex = number.IntValue();
		}

		AttributeKey fontName = attributes.GetName(AttributeKey.FontName);
		if (fontName != null)
		{
			target.SetFontName(fontName.GetName());
		}

		NodeList box = attributes.GetArray(AttributeKey.FontBBox);
		if (box != null)
		{
			int[] bounds = new int[4];
			bounds[0] = box.GetNumber(0).IntValue();
			bounds[1] = box.GetNumber(1).IntValue();
			bounds[2] = box.GetNumber(2).IntValue();
			bounds[3] = box.GetNumber(3).IntValue();
			// Corners may arrive in either order; the swaps make [0],[1] the lower-left and
			// [2],[3] the upper-right, e.g. 500,-200,0,800 becomes 0,-200,500,800.
			if (bounds[0] > bounds[2])
			{
				int swap = bounds[0];
				bounds[0] = bounds[2];
				bounds[2] = swap;
			}
			if (bounds[1] > bounds[3])
			{
				int swap = bounds[1];
				bounds[1] = bounds[3];
				bounds[3] = swap;
			}
			target.SetBoundingBox(bounds);
			// When neither ascent nor descent was set, both are derived from the box and scaled so
			// their span is 1000, e.g. top 900 and bottom -300 give a span of 1200, so ascent 750
			// and descent -250.
			if (target.GetMetrics().GetAscent() == 0 && target.GetMetrics().GetDescent() == 0)
			{
				float top = Math.Max(bounds[3], target.GetMetrics().GetAscent());
				float bottom = Math.Min(bounds[1], target.GetMetrics().GetDescent());
				if (top != bottom)
				{
					target.SetAscent((int)(top * 1000f / (top - bottom)));
					target.SetDescent((int)(bottom * 1000f / (top - bottom)));
				}
			}
		}

		TextValue family = attributes.GetText(AttributeKey.FontFamily);
		if (family != null)
		{
			target.SetFontFamily(family.GetText());
		}

		NumberValue flags = attributes.GetNumber(AttributeKey.Flags);
		if (flags != null)
		{
			int value = flags.IntValue();
			// Bit value 1 sets fixed pitch and 262144 (2^18) sets force bold; a clear bit leaves
			// that setting as it was.
			if ((value & 1) != 0)
			{
				target.SetFixedPitch(true);
			}
			if ((value & 262144) != 0)
			{
				target.SetForceBold(true);
			}
		}

		// FontFile, FontFile2 and FontFile3 are tried in that order and the loop returns at the
		// first one present, so only one stream is recorded; with none, currentKey and
		// primaryValue keep their earlier values.
		foreach (AttributeKey key in new AttributeKey[] { AttributeKey.FontFile, AttributeKey.FontFile2, AttributeKey.FontFile3 })
		{
			if (attributes.ContainsKey(key))
			{
				target.currentKey = key;
				target.primaryValue = attributes.GetStream(key);
				return;
			}
		}
	}
}
