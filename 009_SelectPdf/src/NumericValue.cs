/*
 * Holds a document number as an int, a long or a float, and fills in the other representations
 * when it is set. It writes the number as culture-neutral text. It also carries an owner, a hidden
 * flag, a generation and a position. Duplicate picks the constructor that matches the active kind,
 * and int is checked before long, which is checked before float.
 */
using System;
using System.Globalization;

internal sealed class NumericValue : PdfObject2
{
	private int intValue;

	private float floatValue;

	private bool isInt;

	private bool isLong;

	private Holder parent;

	private bool isHidden;

	private int generation;

	private long longValue;

	private int position = -1;

	public NumericValue(int value)
	{
		SetIntValue(value);
	}

	public NumericValue(long value)
	{
		SetLongValue(value);
	}

	public NumericValue(float value)
	{
		SetFloatValue(value);
	}

	public NumericValue(double value)
	{
		// Narrowing to float keeps only about seven significant digits.
		SetFloatValue((float)value);
	}

	internal long LongValue()
	{
		return longValue;
	}

	internal void SetLongValue(long value)
	{
		// The int copy uses an unchecked cast, so 3,000,000,000 becomes -1,294,967,296. The float
		// copy may also round.
		isInt = false;
		isLong = true;
		longValue = value;
		intValue = (int)value;
		floatValue = value;
	}

	public int IntValue()
	{
		return intValue;
	}

	public void SetIntValue(int value)
	{
		// isLong is not cleared here, but WriteTo and Duplicate test isInt first, so the int value
		// wins.
		isInt = true;
		intValue = value;
		longValue = value;
		floatValue = value;
	}

	public float FloatValue()
	{
		return floatValue;
	}

	public void SetFloatValue(float value)
	{
		// longValue is left unchanged. The int copy truncates toward zero, so 2.7 gives 2 and -2.7
		// gives -2.
		isInt = false;
		isLong = false;
		floatValue = value;
		intValue = (int)value;
	}

	public bool IsIntValue()
	{
		return isInt;
	}

	public void SetIsIntValue(bool value)
	{
		isInt = value;
	}

	internal bool IsLongValue()
	{
		return isLong;
	}

	internal void SetIsLongValue(bool value)
	{
		isLong = value;
	}

	public Holder Parent()
	{
		return parent;
	}

	public void Parent(Holder value)
	{
		parent = value;
	}

	public bool IsHidden()
	{
		return isHidden;
	}

	public void IsHidden(bool value)
	{
		isHidden = value;
	}

	public int Generation()
	{
		return generation;
	}

	public void Generation(int value)
	{
		generation = value;
	}

	public int Position()
	{
		return position;
	}

	public void Position(int value)
	{
		position = value;
	}

	public PdfObject2 DefaultValue()
	{
		return null;
	}

	public static string FormatFloat(float value)
	{
		// The invariant culture keeps the decimal separator a period whatever the thread culture
		// is.
		return value.ToString(StringResolver.Decode(-75581628), CultureInfo.InvariantCulture);
	}

	public static float MinOf3(float first, float second, float third)
	{
		float num = Math.Min(first, second);
		return Math.Min(third, num);
	}

	public static float MaxOf3(float first, float second, float third)
	{
		float num = Math.Max(first, second);
		return Math.Max(third, num);
	}

	public void WriteTo(IValueAccessor writer)
	{
		if (IsIntValue())
		{
			writer.SetLabel(IntValue().ToString(CultureInfo.InvariantCulture));
			return;
		}
		if (IsLongValue())
		{
			writer.SetLabel(LongValue().ToString(CultureInfo.InvariantCulture));
			return;
		}
		// A whole float such as 4.0 is written through the truncated int as "4". A value such as
		// 2.5 falls through to FormatFloat.
		if (FloatValue() - Math.Truncate(FloatValue()) == 0.0)
		{
			writer.SetLabel(IntValue().ToString(CultureInfo.InvariantCulture));
			return;
		}
		writer.SetLabel(FormatFloat(FloatValue()));
	}

	/// <summary>
	/// Only the number and its kind are copied. Owner, hidden flag, generation and position start
	/// fresh, and the writer argument is not used.
	/// </summary>
	public PdfObject2 Duplicate(DocumentWriter2 documentWriter)
	{
		NumericValue obj = null;
		if (IsIntValue())
		{
			obj = new NumericValue(IntValue());
		}
		else if (IsLongValue())
		{
			obj = new NumericValue(LongValue());
		}
		else
		{
			obj = new NumericValue(FloatValue());
		}
		return obj;
	}
}
