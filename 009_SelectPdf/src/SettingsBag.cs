/*
 * Exposes two float settings and one string setting, stored as named items of a cached XML
 * element. The element's name and namespace come from the overrides below.
 */
using System;

public sealed class SettingsBag : CachedXmlElement
{
	public float FirstSetting()
	{
		return this.GetItem(StringResolver.Decode(-75685438)).GetFloat();
	}

	public void FirstSetting(float value)
	{
		this.GetItem(StringResolver.Decode(-75685438)).SetFloat(value);
	}

	public float SecondSetting()
	{
		return this.GetItem(StringResolver.Decode(-75685055)).GetFloat();
	}

	public void SecondSetting(float value)
	{
		this.GetItem(StringResolver.Decode(-75685055)).SetFloat(value);
	}

	public string NameSetting()
	{
		return this.GetItem(StringResolver.Decode(-75940772)).Value();
	}

	public void NameSetting(string value)
	{
		// Null is rejected before the item is touched, so the stored value stays unchanged.
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75940757));
		}
		this.GetItem(StringResolver.Decode(-75940772)).SetValue(value);
	}

	protected override string ElementName()
	{
		return StringResolver.Decode(-75940762);
	}

	protected override string ElementNamespace()
	{
		return StringResolver.Decode(-75940750);
	}

	/// <summary>
	/// Nothing further happens after a commit.
	/// </summary>
	protected override void OnCommitted()
	{
	}
}
