/*
 * Holds a settings record made of a category, a duration-kind value, optional contact details,
 * three text fields and an optional timestamp, and converts it to and from text. ToString writes
 * each value as a labelled line built from StringTable strings. Parse reads the values back with
 * one case-insensitive regex per value, taking each value from a named group. The timestamp uses
 * one shared format string and one shared marker for "no value". Contact details are written only
 * when present, after a line saying whether they are null, and Parse throws a plain Exception at
 * the first expected label it cannot find.
 */
using System;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

internal sealed class ConfigRecord
{
	private LicenseCategory category;

	private LicenseDuration priority;

	private ContactInfo details;

	private string title;

	private string author;

	private string source;

	/// <summary>
	/// Held as object so it can be null; ToString and Parse treat it as a DateTime when it is set.
	/// </summary>
	private object timestamp;

	public LicenseCategory GetCategory()
	{
		return category;
	}
	public void SetCategory(LicenseCategory value)
	{
		category = value;
	}
	public LicenseDuration GetPriority()
	{
		return priority;
	}
	public void SetPriority(LicenseDuration value)
	{
		priority = value;
	}
	public ContactInfo GetDetails()
	{
		return details;
	}
	public void SetDetails(ContactInfo value)
	{
		details = value;
	}
	public string GetTitle()
	{
		return title;
	}
	public void SetTitle(string value)
	{
		title = value;
	}
	public string GetAuthor()
	{
		return author;
	}
	public void SetAuthor(string value)
	{
		author = value;
	}
	public string GetSource()
	{
		return source;
	}
	public void SetSource(string value)
	{
		source = value;
	}
	public object GetTimestamp()
	{
		return timestamp;
	}
	public void SetTimestamp(object value)
	{
		timestamp = value;
	}

	/// <summary>
	/// Each line is a label, the value, then the same terminator string, in this order: title,
	/// author, source, category, priority, timestamp, null flag, then the detail fields.
	/// </summary>
	public override string ToString()
	{
		StringBuilder sb = new StringBuilder();
		sb.Append(StringTable.qdu(-1702906637) + title + StringTable.qdu(-1702983826));
		sb.Append(StringTable.qdu(-1702906747) + author + StringTable.qdu(-1702983826));
		sb.Append(StringTable.qdu(-1702906705) + source + StringTable.qdu(-1702983826));
		sb.Append(StringTable.qdu(-1702906691) + category.ToString() + StringTable.qdu(-1702983826));
		sb.Append(StringTable.qdu(-1702906809) + priority.ToString() + StringTable.qdu(-1702983826));
		// A null timestamp writes the same marker that Parse compares against, so a missing
		// timestamp comes back as null; an object here that is not a DateTime makes the cast throw
		// InvalidCastException.
		sb.Append(StringTable.qdu(-1702906771) + (timestamp == null ? StringTable.qdu(-1703256348) : ((DateTime)timestamp).ToString(StringTable.qdu(-1702906768))) + StringTable.qdu(-1702983826));
		// Writes True when there are no details; Parse builds details only when it reads False
		// here.
		sb.Append(StringTable.qdu(-1702906873) + (details == null).ToString() + StringTable.qdu(-1702983826));
		if(details != null)
		{
			sb.Append(StringTable.qdu(-1702906838) + details.prl() + StringTable.qdu(-1702983826));
			sb.Append(StringTable.qdu(-1702906829) + details.prm() + StringTable.qdu(-1702983826));
			sb.Append(StringTable.qdu(-1702904869) + details.prn() + StringTable.qdu(-1702983826));
			sb.Append(StringTable.qdu(-1702904863) + details.pro() + StringTable.qdu(-1702983826));
			sb.Append(StringTable.qdu(-1702904951) + details.prk() + StringTable.qdu(-1702983826));
		}

		return sb.ToString();
	}

	/// <summary>
	/// Each pattern is matched against the whole input on its own, so only the presence of each
	/// label matters, not the order of the lines in s. A null s makes Regex.Match throw
	/// ArgumentNullException.
	/// </summary>
	public static ConfigRecord Parse(string s)
	{
		Match m;
		string p;
		ConfigRecord result = new ConfigRecord();
		p = StringTable.qdu(-1702904932);
		m = Regex.Match(s, p, RegexOptions.IgnoreCase);
		if(!m.Success)
			throw new Exception(StringTable.qdu(-1702905022));
		result.SetTitle(m.Groups[StringTable.qdu(-1702904989)].Value);
		p = StringTable.qdu(-1702904976);
		m = Regex.Match(s, p, RegexOptions.IgnoreCase);
		if(!m.Success)
			throw new Exception(StringTable.qdu(-1702905050));
		result.SetAuthor(m.Groups[StringTable.qdu(-1702905145)].Value);
		p = StringTable.qdu(-1702905132);
		m = Regex.Match(s, p, RegexOptions.IgnoreCase);
		if(!m.Success)
			throw new Exception(StringTable.qdu(-1702905213));
		result.SetSource(m.Groups[StringTable.qdu(-1702905183)].Value);
		p = StringTable.qdu(-1702905165);
		m = Regex.Match(s, p, RegexOptions.IgnoreCase);
		if(!m.Success)
			throw new Exception(StringTable.qdu(-1702905247));
		string tempVar = m.Groups[StringTable.qdu(-1702905342)].Value;
		// Enum.Parse here is case-sensitive and also accepts numeric text; a name not defined in
		// LicenseCategory throws ArgumentException.
		result.SetCategory((LicenseCategory)Enum.Parse(typeof(LicenseCategory), tempVar));

		p = StringTable.qdu(-1702905321);

		m = Regex.Match(s, p, RegexOptions.IgnoreCase);
		if(!m.Success)
			throw new Exception(StringTable.qdu(-1702905379));
		string tempVar2 = m.Groups[StringTable.qdu(-1702905358)].Value;
		result.SetPriority((LicenseDuration)Enum.Parse(typeof(LicenseDuration), tempVar2));

		p = StringTable.qdu(-1702905445);
		m = Regex.Match(s, p, RegexOptions.IgnoreCase);
		if(!m.Success)
			throw new Exception(StringTable.qdu(-1702905525));
		string d = m.Groups[StringTable.qdu(-1702905515)].Value;
		// Set to null first so that the timestamp stays null when the text holds the empty marker.
		result.SetTimestamp(null);
		if(d != StringTable.qdu(-1703256348))
			result.SetTimestamp(DateTime.ParseExact(d, StringTable.qdu(-1702906768), CultureInfo.InvariantCulture));

		result.SetDetails(null);
		p = StringTable.qdu(-1702905477);
		m = Regex.Match(s, p, RegexOptions.IgnoreCase);
		if(!m.Success)
			throw new Exception(StringTable.qdu(-1702905557));
		// bool.Parse accepts True or False in any letter case; any other text throws
		// FormatException.
		if(!bool.Parse(m.Groups[StringTable.qdu(-1702905654)].Value))
		{
			// Details are attached to result before their fields are read, but if a field label is
			// missing the exception propagates and the partly filled record is never returned.
			result.SetDetails(new ContactInfo());
			p = StringTable.qdu(-1702905640);
			m = Regex.Match(s, p, RegexOptions.IgnoreCase);
			if(!m.Success)
				throw new Exception(StringTable.qdu(-1702905716));
			result.GetDetails().prl(m.Groups[StringTable.qdu(-1702905696)].Value);
			p = StringTable.qdu(-1702905676);
			m = Regex.Match(s, p, RegexOptions.IgnoreCase);
			if(!m.Success)
				throw new Exception(StringTable.qdu(-1702905730));
			result.GetDetails().prm(m.Groups[StringTable.qdu(-1702905839)].Value);
			p = StringTable.qdu(-1702905820);
			m = Regex.Match(s, p, RegexOptions.IgnoreCase);
			if(!m.Success)
				throw new Exception(StringTable.qdu(-1702903838));
			result.GetDetails().prn(m.Groups[StringTable.qdu(-1702903909)].Value);
			p = StringTable.qdu(-1702903892);
			m = Regex.Match(s, p, RegexOptions.IgnoreCase);
			if(!m.Success)
				throw new Exception(StringTable.qdu(-1702903978));
			result.GetDetails().pro(m.Groups[StringTable.qdu(-1702904055)].Value);
			p = StringTable.qdu(-1702904036);
			m = Regex.Match(s, p, RegexOptions.IgnoreCase);
			if(!m.Success)
				throw new Exception(StringTable.qdu(-1702904116));
			result.GetDetails().prk(m.Groups[StringTable.qdu(-1702904094)].Value);
		}

		return result;
	}
}
