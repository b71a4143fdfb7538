/// <summary>
/// A glyph that carries line-break data: a class, a subclass, an extra value and ambiguous and
/// special flags. When built from a glyph alone, it derives its class and subclass from the code
/// point through ResolveClass; the other constructors take the values they are given. Equals holds
/// only when the base glyph test passes and all five values agree.
/// </summary>
internal sealed class LineBreakProperties : Glyph
{

	/// <summary>
	/// Both this and subclass stay -1 when the code point is -1 or less, because ResolveClass then
	/// returns early.
	/// </summary>
	private int lineClass = -1;

	private int subclass = -1;

	private int extra;

	private bool ambiguous;

	private bool special;

	private static int[] classOverrides;

	internal LineBreakProperties(Glyph glyph)
		: base(glyph)
	{
		ResolveClass();
	}

	internal LineBreakProperties(Glyph glyph, int lineClass, int subclass, int extra)
		: base(glyph)
	{
		Class(lineClass);
		Subclass(subclass);
		Extra(extra);
	}

	internal LineBreakProperties(Glyph glyph, int lineClass, int subclass, int extra, bool ambiguous, bool special)
		: base(glyph)
	{
		this.lineClass = lineClass;
		this.subclass = subclass;
		this.extra = extra;
		this.ambiguous = ambiguous;
		this.special = special;
	}

	internal int Class()
	{
		return lineClass;
	}

	internal void Class(int value)
	{
		lineClass = value;
	}

	internal int Subclass()
	{
		return subclass;
	}

	internal void Subclass(int value)
	{
		subclass = value;
	}

	internal int Extra()
	{
		return extra;
	}

	internal void Extra(int value)
	{
		extra = value;
	}

	internal bool IsAmbiguous()
	{
		return ambiguous;
	}

	internal void IsAmbiguous(bool value)
	{
		ambiguous = value;
	}

	internal bool IsSpecial()
	{
		return special;
	}

	internal void IsSpecial(bool value)
	{
		special = value;
	}

    public override bool Equals(object obj)
    {
        if (!base.Equals(obj))
        {
            return false;
        }
        LineBreakProperties other = obj as LineBreakProperties;
        if (Class() == other.Class() && Subclass() == other.Subclass() && Extra() == other.Extra() && IsAmbiguous() == other.IsAmbiguous() && IsSpecial() == other.IsSpecial())
        {
            return true;
        }
        return false;
    }

	internal void ResolveClass()
	{
		if (GetCodePoint() <= -1)
		{
			return;
		}
		int codePoint = GetCodePoint();
		CodeTable3 table = new CodeTable3();
		int properties = table.jjs(codePoint);
		// The table packs the region into the low seven bits and the category from bit 8 up; for
		// example, 0x0305 yields region 5 and category 3.
		int region = properties & 127;
		properties >>= 8;
		int category = properties;
		// Because of the else-if chain, only the first matching code point rule replaces the
		// looked-up region, and in some cases the category.
		if ((codePoint >= 2385 && codePoint <= 2386) || (codePoint >= 7376 && codePoint <= 7378) || (codePoint >= 7380 && codePoint <= 7393) || codePoint == 7412)
		{
			region = 10;
		}
		else if (codePoint >= 2387 && codePoint <= 2388)
		{
			region = 8;
		}
		else if ((codePoint >= 2674 && codePoint <= 2675) || (codePoint >= 7413 && codePoint <= 7414))
		{
			region = 1;
		}
		else if (codePoint >= 7394 && codePoint <= 7400)
		{
			region = 10;
		}
		else if (codePoint == 7405)
		{
			region = 10;
		}
		else if ((codePoint >= 43250 && codePoint <= 43255) || (codePoint >= 7401 && codePoint <= 7404) || (codePoint >= 7406 && codePoint <= 7409))
		{
			region = 18;
		}
		else if (codePoint == 6091 || codePoint == 6099 || codePoint == 6109 || (codePoint >= 6093 && codePoint <= 6097))
		{
			region = 7;
			category = 6;
		}
		else if (codePoint == 6086)
		{
			region = 3;
		}
		else if (codePoint == 6098)
		{
			region = 14;
		}
		else if (codePoint >= 8208 && codePoint <= 8209)
		{
			region = 11;
		}
		else if (codePoint == 9676)
		{
			region = 12;
		}
		else if (codePoint == 43394)
		{
			region = 8;
		}
		else if (codePoint == 43454)
		{
			region = 31;
		}
		else if (codePoint == 43453)
		{
			region = 7;
			category = 11;
		}
		// A region whose bit is set in this mask forces category 4. For example, region 1 gives 1L
		// << 1 = 0x2, which the mask contains. Code points listed in classOverrides then move to
		// region 16.
		if (((1L << region) & 0x80013806L) != 0L)
		{
			category = 4;
			for (int i = 0; i < classOverrides.Length; i++)
			{
				if (classOverrides[i] == codePoint)
				{
					region = 16;
					break;
				}
			}
		}
		else if (region == 7)
		{
			// For region 7, a second table lookup refines the category and takes the current one
			// as input, including a category set by an override above.
			category = table.jjs(codePoint, category);
		}
		else if (((1L << region) & 0x40700L) != 0L)
		{
			// Region 8 gives 1L << 8 = 0x100, which lies inside this mask, so its category becomes
			// 14.
			category = 14;
		}
		if (codePoint == 2817)
		{
			// This check runs last, so it wins over every earlier category.
			category = 7;
		}
		Class(region);
		Subclass(category);
	}
}
