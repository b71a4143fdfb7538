/*
 * Builds a list value that names a target page, a fit mode key and optional numbers, in that
 * order. Each public overload picks one fit mode and passes NaN for every slot that mode does not
 * use; the two general Add methods then append the page, the key and each number that is not NaN.
 * The page is given either as a Section, stored as a reference to its object, or as a one-based
 * page number, stored as a zero-based index.
 */
using System.Collections.Generic;

internal sealed class ValueBuilder3
	: NodeRef
{
	/// <summary>
	/// Returns the first entry of the list, which is always the page entry, because both general
	/// Add methods append it before anything else.
	/// </summary>
	public override Value Resolve(IDictionary<string, Value> values)
	{
		return ((NodeList)GetObject()).Get(0);
	}

	/// <summary>
	/// XYZ mode takes left, top and zoom; bottom and right are NaN and so never reach the list.
	/// </summary>
	public static ValueBuilder3 Add(Section section, float left, float top, float zoom)
	{
		return Add(section, AttributeKey.XYZ, left, float.NaN, float.NaN, top, zoom);
	}

	public static ValueBuilder3 Add(int pageNumber, float left, float top, float zoom)
	{
		return Add(pageNumber, AttributeKey.XYZ, left, float.NaN, float.NaN, top, zoom);
	}

	public static ValueBuilder3 Add(Section section)
	{
		return Add(section, AttributeKey.Fit, float.NaN, float.NaN, float.NaN, float.NaN, float.NaN);
	}

	public static ValueBuilder3 Add(int pageNumber)
	{
		return Add(pageNumber, AttributeKey.Fit, float.NaN, float.NaN, float.NaN, float.NaN, float.NaN);
	}

	public static ValueBuilder3 Add(Section section, float top)
	{
		return Add(section, AttributeKey.FitH, float.NaN, float.NaN, float.NaN, top, float.NaN);
	}

	public static ValueBuilder3 Add(int pageNumber, float top)
	{
		return Add(pageNumber, AttributeKey.FitH, float.NaN, float.NaN, float.NaN, top, float.NaN);
	}

	public static ValueBuilder3 Wrap(Section section, float left)
	{
		return Add(section, AttributeKey.FitV, left, float.NaN, float.NaN, float.NaN, float.NaN);
	}

	public static ValueBuilder3 Wrap(int pageNumber, float left)
	{
		return Add(pageNumber, AttributeKey.FitV, left, float.NaN, float.NaN, float.NaN, float.NaN);
	}

	public static ValueBuilder3 Add(Section section, float left, float bottom, float right, float top)
	{
		return Add(section, AttributeKey.FitR, left, bottom, right, top, float.NaN);
	}

	public static ValueBuilder3 Add(int pageNumber, float left, float bottom, float right, float top)
	{
		return Add(pageNumber, AttributeKey.FitR, left, bottom, right, top, float.NaN);
	}

	public static ValueBuilder3 Wrap(Section section)
	{
		return Add(section, AttributeKey.FitB, float.NaN, float.NaN, float.NaN, float.NaN, float.NaN);
	}

	public static ValueBuilder3 Wrap(int pageNumber)
	{
		return Add(pageNumber, AttributeKey.FitB, float.NaN, float.NaN, float.NaN, float.NaN, float.NaN);
	}

	public static ValueBuilder3 Nest(Section section, float top)
	{
		return Add(section, AttributeKey.FitBH, float.NaN, float.NaN, float.NaN, top, float.NaN);
	}

	public static ValueBuilder3 Nest(int pageNumber, float top)
	{
		return Add(pageNumber, AttributeKey.FitBH, float.NaN, float.NaN, float.NaN, top, float.NaN);
	}

	public static ValueBuilder3 Pad(Section section, float left)
	{
		return Add(section, AttributeKey.FitBV, left, float.NaN, float.NaN, float.NaN, float.NaN);
	}

	public static ValueBuilder3 Pad(int pageNumber, float left)
	{
		return Add(pageNumber, AttributeKey.FitBV, left, float.NaN, float.NaN, float.NaN, float.NaN);
	}

	/// <summary>
	/// Numbers are appended in a fixed order: left, bottom, right, top, zoom, with NaN ones
	/// skipped. For example, FitH with top 500 gives [page reference, FitH, 500].
	/// </summary>
	public static ValueBuilder3 Add(Section section, AttributeKey kind, float left, float bottom, float right, float top, float zoom)
	{
		return new ValueBuilder3()
			.AppendPage(section)
			.AppendKey(kind)
			.AppendNumber(left)
			.AppendNumber(bottom)
			.AppendNumber(right)
			.AppendNumber(top)
			.AppendNumber(zoom);
	}

	/// <summary>
	/// The page number is taken as one-based and stored as pageNumber - 1 with no range check. For
	/// example, Add(3, 10, 700, 1.5f) gives [2, XYZ, 10, 700, 1.5].
	/// </summary>
	public static ValueBuilder3 Add(int pageNumber, AttributeKey kind, float left, float bottom, float right, float top, float zoom)
	{
		return new ValueBuilder3()
			.AppendPage(pageNumber - 1)
			.AppendKey(kind)
			.AppendNumber(left)
			.AppendNumber(bottom)
			.AppendNumber(right)
			.AppendNumber(top)
			.AppendNumber(zoom);
	}

	protected internal override bool HasChildren()
	{
		return false;
	}

	/// <summary>
	/// NaN is the marker for an unused slot, so a caller cannot store NaN itself; any other value
	/// is widened to double.
	/// </summary>
	private ValueBuilder3 AppendNumber(float number)
	{
		if (!float.IsNaN(number))
		{
			((NodeList)GetObject()).Add(new NumberValue((double)number));
		}

		return this;
	}

	private ValueBuilder3 AppendPage(int pageIndex)
	{
		((NodeList)GetObject()).Add(new NumberValue(pageIndex));
		return this;
	}

	/// <summary>
	/// Stores a reference to the section's object rather than a number, so the entry points at that
	/// object instead of at a position.
	/// </summary>
	private ValueBuilder3 AppendPage(Section section)
	{
		((NodeList)GetObject()).Add((Value)section.GetObject().GetReference());
		return this;
	}

	private ValueBuilder3 AppendKey(AttributeKey key)
	{
		((NodeList)GetObject()).Add(key);
		return this;
	}
}
