/// <summary>
/// Holds a set of styles and keeps them in a property bag
/// </summary>
internal sealed class StyleSet : ISource
{
	/// <summary>
	/// Each style field mirrors an entry in properties; both start empty, and only the setters fill
	/// the bag.
	/// </summary>
	private NodeBase defaultStyle;
	private NodeBase headerStyle;
	private NodeBase footerStyle;
	private NodeBase titleStyle;
	private NodeBase bodyStyle;
	private NodeBase noteStyle;
	private PropertyBag3 properties = new PropertyBag3();

	public StyleSet()
	{
	}

	public NodeBase DefaultStyle()
	{
		return defaultStyle;
	}

	public void SetDefaultStyle(NodeBase value)
	{
		// Assigning the same instance again does nothing, so the bag is written only when the
		// reference changes; every other setter follows this pattern with its own key.
		if (!ReferenceEquals(defaultStyle, value))
		{
			defaultStyle = value;
			properties.SetWrapped(StringResolver.Decode(-75684984), defaultStyle);
		}
	}

	public NodeBase HeaderStyle()
	{
		return headerStyle;
	}

	public void SetHeaderStyle(NodeBase value)
	{
		if (!ReferenceEquals(headerStyle, value))
		{
			headerStyle = value;
			properties.SetWrapped(StringResolver.Decode(-75685407), headerStyle);
		}
	}

	public NodeBase FooterStyle()
	{
		return footerStyle;
	}

	public void SetFooterStyle(NodeBase value)
	{
		if (!ReferenceEquals(footerStyle, value))
		{
			footerStyle = value;
			properties.SetWrapped(StringResolver.Decode(-75684883), footerStyle);
		}
	}

	public NodeBase TitleStyle()
	{
		return titleStyle;
	}

	public void SetTitleStyle(NodeBase value)
	{
		if (!ReferenceEquals(titleStyle, value))
		{
			titleStyle = value;
			properties.SetWrapped(StringResolver.Decode(-75685872), titleStyle);
		}
	}

	public NodeBase BodyStyle()
	{
		return bodyStyle;
	}

	public void SetBodyStyle(NodeBase value)
	{
		if (!ReferenceEquals(bodyStyle, value))
		{
			bodyStyle = value;
			properties.SetWrapped(StringResolver.Decode(-75575922), bodyStyle);
		}
	}

	public NodeBase NoteStyle()
	{
		return noteStyle;
	}

	public void SetNoteStyle(NodeBase value)
	{
		if (!ReferenceEquals(noteStyle, value))
		{
			noteStyle = value;
			properties.SetWrapped(StringResolver.Decode(-75575929), noteStyle);
		}
	}

	/// <summary>
	/// Returns the live bag, so styles set after this call still show up in it.
	/// </summary>
	PdfObject2 ISource.Provide()
	{
		return properties;
	}
}
