/*
 * Wraps a date value that is either a PdfDate or a GeneralizedTime and converts it to text or to a
 * DateTime on request. FromObject returns null and existing SourceItem instances unchanged and
 * rejects any other type.
 */
using System;

internal sealed class SourceItem : DerEncodableBase
{
	internal EncodedValue source;

	internal SourceItem(EncodedValue source)
	{
		this.source = source;
	}

	internal static SourceItem FromObject(object value)
	{
		if (value != null && !(value is SourceItem))
		{
			if (value is PdfDate pdfDate)
			{
				return new SourceItem(pdfDate);
			}
			if (value is GeneralizedTime generalizedTime)
			{
				return new SourceItem(generalizedTime);
			}
			throw new ArgumentException(StringResolver.Decode(-75586439));
		}
		return (SourceItem)value;
	}

	internal string GetTitle()
	{
		if (source is PdfDate)
		{
			return ((PdfDate)(object)source).ToPdfDateString();
		}
		if (source is GeneralizedTime)
		{
			return ((GeneralizedTime)(object)source).GetValue();
		}
		// Any other wrapped type gives null, so ToString can also return null.
		return null;
	}

	internal DateTime GetTimestamp()
	{
		try
		{
			if (source is PdfDate pdfDate)
			{
				return pdfDate.ToUtcDateTime();
			}
			if (source is GeneralizedTime generalizedTime)
			{
				return generalizedTime.ToDateTime();
			}
			// When neither type matches, the current local time is returned.
			return DateTime.Now;
		}
		catch (FormatException)
		{
			// A parse failure is rethrown as InvalidOperationException, using the same message
			// text as FromObject's rejection.
			throw new InvalidOperationException(StringResolver.Decode(-75586439));
		}
	}

	public override EncodedValue GetMetadata()
	{
		return source;
	}

	public override string ToString()
	{
		return GetTitle();
	}
}
