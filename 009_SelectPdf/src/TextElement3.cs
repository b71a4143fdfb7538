/*
 * Base for text elements that keep a string, margins and an owner, plus helpers used while laying
 * them out and emitting them. MapAlignment turns a horizontal alignment into a text alignment.
 * ArrangeBounds shrinks a layout rectangle by one border side and picks the edge from the
 * rotation. AddHyperlink records a font object in the document's resource dictionary under its
 * container's name. The three string helpers cut a label at a delimiter, then clean it or pick a
 * known token from it.
 */
using System;
using System.Drawing;

public abstract class TextElement3 {
	private Visibility owner;
	internal string label;
	internal bool isHidden;
	private string text = string.Empty;
	private Margins format = new Margins();
	public string GetText() { return text; }
	public void SetText(string to) { text = to; }
	public Margins GetFormat() { return format; }
	public void SetFormat(Margins to) { format = to; }
	public Visibility GetOwner() { return owner; }
	public void SetOwner(Visibility to) { owner = to; }

	internal TextAlignment MapAlignment(HorizontalAlign3 alignment)
	{
		// Center is the fallback, so any value not listed below also maps to Center.
		TextAlignment horizAlignment = TextAlignment.Center;
		if (alignment == HorizontalAlign3.Center)
			horizAlignment = TextAlignment.Center;
		else if (alignment == HorizontalAlign3.Justify || alignment == HorizontalAlign3.JustifyAll)
			horizAlignment = TextAlignment.Justify;
		else if (alignment == HorizontalAlign3.Left)
			horizAlignment = TextAlignment.Left;
		else if (alignment == HorizontalAlign3.Right)
			horizAlignment = TextAlignment.Right;
		return (horizAlignment);
	}

	internal void AddHyperlink(Document3 document, MeasuredText link)
	{
		// Only PdfFont2 instances are registered; anything else, including null, is ignored.
		if (link != null && link is PdfFont2)
		{
			ScriptSession session = document.GetContentsStore();
			if (session.GetProperties() != null)
			{
				PropertyBag3 properties = session.GetProperties();
				// The bag holds a cache under one key, and the cache holds a name-to-reference bag
				// under a second key; the branches below create whichever level is missing.
				if (properties.ContainsKey2(StringResolver.Decode(-75577821)))
				{
					ImageResourceCache cache = properties.GetEntries()[new PdfName(StringResolver.Decode(-75577821))] as ImageResourceCache;
					// If a value under the key is not a cache, registration stops and that value
					// is not replaced.
					if (cache == null)
						return;
					PropertyBag3 entries = cache.GetEntries()[new PdfName(StringResolver.Decode(-75596960))] as PropertyBag3;
					if (entries != null)
					{
						// A name that is already present keeps its first reference, so repeated
						// calls for the same container add nothing.
						if (!entries.ContainsKey3(new PdfName(link.GetContainer().tnn)))
							entries.GetEntries().Add(new PdfName(link.GetContainer().tnn), new ValueReference((ISource)link));
						return;
					}
					PropertyBag3 newEntries = new PropertyBag3();
					if (!newEntries.ContainsKey3(new PdfName(link.GetContainer().tnn)))
						newEntries.GetEntries().Add(new PdfName(link.GetContainer().tnn), new ValueReference((ISource)link));
					cache.GetEntries().Add(new PdfName(StringResolver.Decode(-75596960)), newEntries);
				}
				else
				{
					ImageResourceCache cache = new ImageResourceCache();
					PropertyBag3 entries = new PropertyBag3();
					entries.GetEntries().Add(new PdfName(link.GetContainer().tnn), new ValueReference((ISource)link));
					cache.SetEntry(new PdfName(StringResolver.Decode(-75596960)), entries);
					properties.GetEntries().Add(new PdfName(StringResolver.Decode(-75577821)), cache);
				}
			}
		}
	}

	internal RectangleF ArrangeBounds(RectangleF bounds, Rotation rotation, TextBlock3 border)
	{
		// Without a border the rectangle is returned unchanged.
		if (border == null)
			return bounds;
		float thickness = border.Thickness();
		Alignment3 side = border.BorderSide();
		float x = bounds.X;
		float y = bounds.Y;
		float width = bounds.Width;
		float height = bounds.Height;
		// The rotation decides which physical edge a logical side lands on; any rotation not
		// listed leaves the rectangle as it is.
		if (rotation == Rotation.RotateAngle0)
		{
			// Top moves the origin down, so bounds (0, 0, 100, 50) with thickness 2 become (0, 2,
			// 100, 48); any side other than Top, Bottom and Left is treated as right.
			if (side == Alignment3.Top) { y += thickness; height -= thickness; }
			else if (side == Alignment3.Bottom) height -= thickness;
			else if (side == Alignment3.Left) { x += thickness; width -= thickness; }
			else width -= thickness;
		}
		else if (rotation == Rotation.RotateAngle180)
		{
			// At 180 degrees the sides swap, so Top trims only the height while Bottom shifts the
			// origin.
			if (side == Alignment3.Top) height -= thickness;
			else if (side == Alignment3.Bottom) { y += thickness; height -= thickness; }
			else if (side == Alignment3.Left) width -= thickness;
			else { x += thickness; width -= thickness; }
		}
		else if (rotation == Rotation.RotateAngle90)
		{
			// At 90 degrees Top and Bottom act on x and width, while Left and Right act on y and
			// height.
			if (side == Alignment3.Top) { x += thickness; width -= thickness; }
			else if (side == Alignment3.Bottom) width -= thickness;
			else if (side == Alignment3.Left) height -= thickness;
			else { y += thickness; height -= thickness; }
		}
		else if (rotation == Rotation.RotateAngle270)
		{
			// At 270 degrees the mapping is the reverse of 90, so Bottom shifts x and Left shifts
			// y.
			if (side == Alignment3.Top) width -= thickness;
			else if (side == Alignment3.Bottom) { x += thickness; width -= thickness; }
			else if (side == Alignment3.Left) { y += thickness; height -= thickness; }
			else height -= thickness;
		}
		return new RectangleF(x, y, width, height);
	}

	internal string NormalizeLabel(string value)
	{
		string result = value;
		// Everything from the first delimiter on is dropped; a null value throws
		// NullReferenceException here.
		if (value.Contains(StringResolver.Decode(-75684627)))
			result = value.Substring(0, value.IndexOf(StringResolver.Decode(-75684627)));
		result = result.Replace(StringResolver.Decode(-75954059), string.Empty);
		result = result.Replace(StringResolver.Decode(-75684635), string.Empty);
		// Only uppercase Y and D are lowered; other letters keep their case.
		result = result.Replace('Y', 'y');
		result = result.Replace('D', 'd');
		result = result.Replace(StringResolver.Decode(-75954175), string.Empty);
		result = result.Replace(StringResolver.Decode(-75684635), string.Empty);
		return result;
	}

	internal string ExtractCategory(string value)
	{
		string result = value;
		if (value.Contains(StringResolver.Decode(-75684627)))
			result = value.Substring(0, value.IndexOf(StringResolver.Decode(-75684627)));
		result = result.TrimEnd();
		result = result.TrimStart();
		// The known tokens are tested in order and the first match is returned whole, so an
		// earlier token wins when several appear.
		if (result.Contains(StringResolver.Decode(-75952800)))
			return StringResolver.Decode(-75952800);
		if (result.Contains(StringResolver.Decode(-75952777)))
			return StringResolver.Decode(-75952777);
		if (result.Contains(StringResolver.Decode(-75952869)))
			return StringResolver.Decode(-75952869);
		if (result.Contains(StringResolver.Decode(-75952855)))
			return StringResolver.Decode(-75952855);
		if (result.Contains(StringResolver.Decode(-75954059)))
		{
			int start = result.IndexOf(StringResolver.Decode(-75954059));
			// The end marker is searched from the start marker onward; if none follows, the cut
			// runs to the end of the text.
			int end = result.IndexOf(StringResolver.Decode(-75684635), start);
			if (end < 0)
				end = result.Length;
			result = result.Substring(start, end - start);
		}
		else if (result.Contains(StringResolver.Decode(-75685055)))
			result = result.Substring(0, result.IndexOf(StringResolver.Decode(-75685055)));
		else if (result.Contains(StringResolver.Decode(-75685031)))
			result = result.Substring(0, result.IndexOf(StringResolver.Decode(-75685031)));
		// The markers are stripped after the cut, so the result holds only the text between them
		// or the text before a separator.
		result = result.Replace(StringResolver.Decode(-75954059), string.Empty);
		result = result.Replace(StringResolver.Decode(-75684635), string.Empty);
		result = result.TrimEnd();
		return result;
	}

	internal string ExtractSubtype(string value)
	{
		string result = value;
		if (value.Contains(StringResolver.Decode(-75684627)))
			result = value.Substring(0, value.IndexOf(StringResolver.Decode(-75684627)));
		result = result.TrimEnd();
		result = result.TrimStart();
		// Uses the same first-match token rule as ExtractCategory, but with a different set of
		// tokens.
		if (result.Contains(StringResolver.Decode(-75953236)))
			return StringResolver.Decode(-75953236);
		if (result.Contains(StringResolver.Decode(-75953229)))
			return StringResolver.Decode(-75953229);
		if (result.Contains(StringResolver.Decode(-75953337)))
			return StringResolver.Decode(-75953337);
		if (result.Contains(StringResolver.Decode(-75953323)))
			return StringResolver.Decode(-75953323);
		if (result.Contains(StringResolver.Decode(-75954175)))
		{
			int start = result.IndexOf(StringResolver.Decode(-75954175));
			int end = result.IndexOf(StringResolver.Decode(-75684635), start);
			if (end < 0)
				end = result.Length;
			result = result.Substring(start, end - start);
		}
		else if (result.Contains(StringResolver.Decode(-75685055)))
		{
			int start = result.IndexOf(StringResolver.Decode(-75685055));
			// Unlike ExtractCategory, this keeps the separator and everything after it, so the two
			// methods return the leading and trailing parts of one label.
			result = result.Substring(start, result.Length - start);
		}
		else if (result.Contains(StringResolver.Decode(-75685031)))
		{
			int start = result.IndexOf(StringResolver.Decode(-75685031));
			result = result.Substring(start, result.Length - start);
		}
		result = result.Replace(StringResolver.Decode(-75954175), string.Empty);
		result = result.Replace(StringResolver.Decode(-75684635), string.Empty);
		result = result.TrimEnd();
		return result;
	}
}
