/*
 * Represents a whole-number document object that holds a 64-bit value. Its output is the value's
 * decimal text in invariant culture, for example -42 becomes "-42". Group, Tag and Enabled are
 * stored alongside the value but are not used by WriteTo.
 */
using System;
using System.Globalization;

[Serializable]
internal sealed class FixedValue : PdfObject
{
	private long value;

	private PdfConformance2 group;

	private ColorMode2 tag;

	/// <summary>
	/// Enabled starts as true, while Group and Tag start at their enum defaults.
	/// </summary>
	private bool enabled = true;

	public FixedValue()
	{
	}

	public FixedValue(long a)
	{
		value = a;
	}

	public PdfConformance2 Group()
	{
		return group;
	}

	public void Group(PdfConformance2 a)
	{
		group = a;
	}

	public ColorMode2 Tag()
	{
		return tag;
	}

	public void Tag(ColorMode2 a)
	{
		tag = a;
	}

	public bool Enabled()
	{
		return enabled;
	}

	public void Enabled(bool a)
	{
		enabled = a;
	}

	public long Value()
	{
		return value;
	}

	public void Value(long a)
	{
		if (a != value)
		{
			value = a;
		}
	}

	/// <summary>
	/// A null array throws, and an empty array gives an empty result; each int is widened to long.
	/// </summary>
	public static FixedValue[] CreateArray(int[] a)
	{
		if (a == null)
		{
			throw new Exception("No 'values' specified.");
		}
		FixedValue[] array = new FixedValue[a.Length];
		for (int i = 0; i < a.Length; i++)
		{
			array[i] = new FixedValue(a[i]);
		}
		return array;
	}

	public static FixedValue Create(int a)
	{
		int num = a;
		return new FixedValue(num);
	}

	public void WriteTo(CompressingWriter a)
	{
		if (a == null)
		{
			throw new Exception("No 'target' specified.");
		}
		long num = Value();
		a.WriteString(num.ToString(CultureInfo.InvariantCulture));
	}
}
