/*
 * Exposes rights-management metadata through the XmlResourceBase section and field accessors. Each
 * value lives in a section looked up by a resolved name. The Uri setters reject null with
 * ArgumentNullException, named after that section. Data returns a bag-kind field, and Reference
 * returns a table.
 */
using System;

/// <summary>
/// Rights-management metadata of a document.
/// </summary>
public sealed class RightsManagementInfo : XmlResourceBase
{
	public override SchemaKind CreateRoot()
	{
		return SchemaKind.RightsManagementSchema;
	}

	protected override string GetResourceId()
	{
		return StringResolver.Decode(-75940331);
	}

	protected override string GetResourceName()
	{
		return StringResolver.Decode(-75939901);
	}

	public Uri Location()
	{
		// Read back through the section's Uri accessor.
		return GetSection(StringResolver.Decode(-75939885)).GetUri();
	}

	public void SetLocation(Uri value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75939885));
		}
		GetSection(StringResolver.Decode(-75939885)).SetUri(value);
	}

	public bool Enabled()
	{
		// The flag is stored through the section's bool accessors, so reading and writing use the
		// same representation.
		return GetSection(StringResolver.Decode(-75563635)).GetBool();
	}

	public void SetEnabled(bool value)
	{
		GetSection(StringResolver.Decode(-75563635)).SetBool(value);
	}

	public XmlValueField Data()
	{
		// Requested as ArrayKind.Bag.
		return GetField(StringResolver.Decode(-75939871), ArrayKind.Bag);
	}

	public PdfValue Reference()
	{
		return GetTable(StringResolver.Decode(-75939843));
	}

	public Uri Address()
	{
		// Read back through the section's Uri accessor.
		return GetSection(StringResolver.Decode(-75939966)).GetUri();
	}

	public void SetAddress(Uri value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75939966));
		}
		GetSection(StringResolver.Decode(-75939966)).SetUri(value);
	}
}
