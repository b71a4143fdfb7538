/*
 * Keeps the fonts registered with a document and makes fonts whose underlying data matches share
 * one drawing source. Each add path builds a font through FontFactory and ends in AddControl or
 * AddFontWithFormat, which search the list for an entry whose drawing source IsSameAs the new one.
 * A match is reused; otherwise the new source is loaded into the owning document and registered
 * with the tracker. When the document's conformance level is not the default, fonts built from a
 * Font are always embedded, and every successful add passes the font to the document's
 * SetFontProvider.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;

[Serializable]
internal sealed class ControlCollection : NotifyingList, IFontList, ICollection, IEnumerable
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public Font2 this[int index] {
		get {
			return (Font2)(object)base[index];
		}
		// The value is stored through the base indexer cast as PdfObject, so a value that is not a
		// PdfObject is stored as null.
		set {
			((ImageFrameCollection)this)[index] = (object)value as PdfObject;
		}
	}

	public Font2 FindItem(StandardFontFace face)
	{
		Font2 result = null;
		int i = 0;
		// Returns the first font in list order whose source handle equals face, or null if none
		// does.
		for (int count = Count; i < count; i++)
		{
			TextMetricsProxy proxy = base[i] as TextMetricsProxy;
			if (proxy.GetSource().Handle == face)
			{
				result = proxy;
				break;
			}
		}
		return result;
	}

	public Font2 AddByName(string name)
	{
		if (name == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return AddControl(FontFactory.CreateFont(name));
	}

	public Font2 AddFont(Font font)
	{
		return AddFontWithOptions(font, false);
	}

	public Font2 AddFontWithOptions(Font font, bool embed)
	{
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (Owner().GetConformanceLevel() != default(eur))
		{
			embed = true;
		}
		return AddControl(FontFactory.CreateFont(font, null, embed));
	}

	public Font2 AddWithSharedFont(StandardFontFace face)
	{
		bool flag = false;
		if (Owner().GetConformanceLevel() != default(eur))
		{
			flag = true;
		}
		if (flag)
		{
			// Under a conformance level the standard face is turned into a system Font and added
			// with embedding, instead of being added as a shared standard font.
			Font systemFont = FontFactory.CreateFont(face).__n25aaf22575e1fedbb82e114f();
			return AddFontWithOptions(systemFont, flag);
		}
		return AddControl(FontFactory.CreateFont(face));
	}

	public Font2 AddFromSource(CjkFontInfo info)
	{
		return AddControl(FontFactory.CreateFont(info));
	}

	public Font2 AddControl(Font2 font)
	{
		TextMetricsProxy proxy = font as TextMetricsProxy;
		if (proxy == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		Document2 document = Owner();
		// A font already in the list is neither searched nor appended again, but it still becomes
		// the document's font provider below.
		if (IndexOfControl(proxy) == -1)
		{
			FontBase sharedSource = null;
			int i = 0;
			// The first matching entry wins; only sources with no match are loaded into the
			// document and tracked, so one source can back several proxies.
			for (int count = Count; i < count; i++)
			{
				TextMetricsProxy existing = InnerList[i] as TextMetricsProxy;
				if (existing.GetDrawingSource().IsSameAs(proxy.GetDrawingSource()))
				{
					sharedSource = existing.GetDrawingSource();
					proxy.SetDrawingSource(sharedSource);
					break;
				}
			}
			if (sharedSource == null)
			{
				FontBase drawingSource = proxy.GetDrawingSource();
				drawingSource.LoadFrom(document);
				CreateTracker().AddItem(drawingSource);
			}
			InnerList.Add(proxy);
		}
		document.SetFontProvider(proxy);
		return proxy;
	}

	public Font2 AddFontWithFormat(Font font, FontSettings settings, bool embed)
	{
		// Either font or settings may be null, but not both; a factory result that is not a
		// TextMetricsProxy gives null instead of an exception.
		if (font == null && settings == null)
		{
			throw new Exception(StringResolver.Decode(-75903086));
		}
		if (Owner().GetConformanceLevel() != default(eur))
		{
			embed = true;
		}
		TextMetricsProxy proxy = FontFactory.CreateFont(font, settings, embed) as TextMetricsProxy;
		if (proxy == null)
		{
			return null;
		}
		Document2 document = Owner();
		FontBase sharedSource = null;
		int i = 0;
		// No IndexOfControl check is made here, so each call appends a new proxy even when it
		// shares an existing source.
		for (int count = Count; i < count; i++)
		{
			TextMetricsProxy existing = InnerList[i] as TextMetricsProxy;
			if (existing.GetDrawingSource().IsSameAs(proxy.GetDrawingSource()))
			{
				sharedSource = existing.GetDrawingSource();
				break;
			}
		}
		if (sharedSource == null)
		{
			FontBase drawingSource = proxy.GetDrawingSource();
			drawingSource.LoadFrom(document);
			CreateTracker().AddItem(drawingSource);
		}
		else
		{
			proxy.SetDrawingSource(sharedSource);
		}
		InnerList.Add(proxy);
		document.SetFontProvider(proxy);
		return proxy;
	}

	public void AddRange(Font2[] fonts)
	{
		if (fonts == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int i = 0;
		// Fonts are added in array order through AddControl; if one throws, the ones before it
		// stay added.
		for (int num = fonts.Length; i < num; i++)
		{
			AddControl(fonts[i]);
		}
	}

	public bool Contains(Font2 font)
	{
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return IndexOfControl(font) != -1;
	}

	public int IndexOfControl(Font2 font)
	{
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return IndexOfItem(font as PdfObject);
	}

	public void RemoveControl(Font2 font)
	{
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		base.RemoveItem(font as PdfObject);
	}

	public void InsertControl(int index, Font2 font)
	{
		TextMetricsProxy proxy = font as TextMetricsProxy;
		if (proxy == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// Inserts at the given position without the sharing search, LoadFrom or SetFontProvider
		// that AddControl performs; the drawing source is registered with the tracker only when
		// the base list does not already contain it.
		InnerList.Insert(index, proxy);
		if (!base.ContainsItem(proxy.GetDrawingSource()))
		{
			CreateTracker().AddItem(proxy.GetDrawingSource());
		}
	}

	public ViewBase CreateView()
	{
		return new ItemEnumerator(this);
	}
}
