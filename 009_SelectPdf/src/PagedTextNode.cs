/*
 * Defines a schema node that reports PagedTextSchema as its root kind. Its accessors fetch named
 * sections, an entry and Bag or Seq fields from the XmlResourceBase base, using keys resolved at
 * runtime.
 */
using System.Diagnostics.CodeAnalysis;

/// <summary>
/// Represents the paged-text metadata schema.
/// </summary>
public sealed class PagedTextNode : XmlResourceBase
{
	#region Public members

	public override SchemaKind CreateRoot() { return SchemaKind.PagedTextSchema; }
	protected override string GetResourceId() { return StringResolver.Decode(-75940192); }
	protected override string GetResourceName() { return StringResolver.Decode(-75940264); }

	public SettingsBag GetDimensions()
	{
		return CreateEntry(StringResolver.Decode(-75940267), EntryKind.Dimensions) as SettingsBag;
	}

	/// <summary>
	/// Reads the same section key that SetPageCount writes, so a value set there is what this
	/// method returns.
	/// </summary>
	public int GetPageCount()
	{
		return this.GetSection(StringResolver.Decode(-75940229)).GetInt();
	}

	public void SetPageCount(int hres)
	{
		this.GetSection(StringResolver.Decode(-75940229)).SetInt(hres);
	}

	public XmlValueField GetBag()
	{
		return this.GetField(StringResolver.Decode(-75588329), ArrayKind.Bag);
	}

	public XmlValueField GetSequence()
	{
		return this.GetField(StringResolver.Decode(-75940236), ArrayKind.Seq);
	}

	public XmlValueField GetAltSequence()
	{
		return this.GetField(StringResolver.Decode(-75940347), ArrayKind.Seq);
	}
	#endregion Public members
}
