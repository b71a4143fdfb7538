/*
 * Draws a page object's embedded content stream onto a System.Drawing surface, keeps a document's
 * information entries in step with its XMP metadata, and reads operands and path text into moves
 * and points. GraphicsRenderer decodes a content stream and gathers its resources. It then
 * composes the object's matrix with the top style on a shared style stack, clips once per object
 * name, and hands the parsed nodes to a page renderer, restoring the graphics state and style
 * stack afterwards. PdfDocumentInfo reads and writes text and date entries, mirrors each into XMP
 * for PDF/A-1b and PDF/A-2b, and passes itself to the writer when one is attached.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text.RegularExpressions;
using System.Xml;

/// <summary>
/// Wraps one content object under a name. The content type is read once at construction, and
/// CreatePageNode and RenderPage do nothing unless it equals one fixed decoded value.
/// </summary>
internal sealed class GraphicsRenderer
{
	private string name;

	private string contentType;

	private FontMetricsReader resources;

	private PropertyBag3 content;

	internal bool IsTransparent;

	internal double Opacity;

	/// <summary>
	/// Name of the last object whose clip box was applied. It starts empty, so the first render
	/// with a clip box always clips, and a repeat render under the same name skips re-clipping.
	/// </summary>
	private string lastClipName = string.Empty;

	public GraphicsRenderer(PropertyBag3 content, string name)
	{
		this.content = content;
		this.name = name;
		// Must run after content is assigned because it reads the type key from it; if the key is
		// absent, contentType stays null and no rendering happens.
		LoadContentType();
	}

	public GraphicsRenderer(PropertyBag3 content, string name, FontMetricsReader resources)
	{
		this.content = content;
		this.name = name;
		Resources(resources);
		LoadContentType();
	}

	internal string Name()
	{
		return name;
	}

	internal void Name(string value)
	{
		name = value;
	}

	internal FontMetricsReader Resources()
	{
		return resources;
	}

	internal void Resources(FontMetricsReader value)
	{
		resources = value;
	}

	internal PropertyBag3 Content()
	{
		return content;
	}

	internal void Content(PropertyBag3 value)
	{
		content = value;
	}

	internal string ContentType()
	{
		return contentType;
	}

	internal void ContentType(string value)
	{
		contentType = value;
	}

	/// <summary>
	/// Returns the parsed node list without drawing, or null for any other content type; the filter
	/// chain runs first so the parser sees decoded bytes.
	/// </summary>
	public ChildList2 CreatePageNode(PropertyBag pageProperties, Stack<GraphicsState> states)
	{
		if (ContentType() == StringResolver.Decode(-75759573))
		{
			PdfStream2 stream = content as PdfStream2;
			stream.ApplyFilterChain();
			ContentParser parser = new ContentParser(stream.GetStream().ToArray());
			return parser.Parse();
		}
		return null;
	}

	/// <summary>
	/// Works in phases: collect resources, apply the object's own matrix, push a style and a saved
	/// graphics state, set the combined transform and optional clip, render, then unwind. The
	/// states stack comes back exactly as passed in, and textElements stays empty unless rendering
	/// happens.
	/// </summary>
	public Stack<GraphicsState> RenderPage(Graphics graphics, PropertyBag pageProperties, Stack<GraphicsState> states, Stack<DrawingStyle> styles, out List<TextElement4> textElements, float scale, bool flag, Dictionary<string, string> fontNameMap)
	{
		textElements = new List<TextElement4>();
		if (ContentType() == StringResolver.Decode(-75759573))
		{
			PdfStream2 stream = content as PdfStream2;
			stream.ApplyFilterChain();
			ContentParser parser = new ContentParser(stream.GetStream().ToArray());
			ChildList2 nodes = parser.Parse();
			PageMetadataReader reader = new PageMetadataReader();
			PropertyBag3 resourceBag = new PropertyBag3();
			PropertyBag3 contentBag = Content();
			PropertyBag pageResources = new PropertyBag();
			// The resources entry may be a reference or an inline bag; every branch ends with a
			// PropertyBag3.
			if (contentBag.ContainsKey2(StringResolver.Decode(-75517609)))
			{
				if (contentBag.GetValue(StringResolver.Decode(-75517609)) is IKey)
				{
					resourceBag = (contentBag.GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3;
				}
				else if (contentBag.GetValue(StringResolver.Decode(-75517609)) is ValueReference)
				{
					resourceBag = (contentBag.GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3;
				}
				else
				{
					resourceBag = contentBag.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;
				}
				// Each collector returns one kind of resource entry from the same bag, and
				// MergeEntries folds them one after another into pageResources.
				Dictionary<string, FontMetricsReader> fonts = new Dictionary<string, FontMetricsReader>();
				pageResources = reader.MergeEntries(pageResources, reader.CollectFontResources(resourceBag, null, ref fonts));
				pageResources = reader.MergeEntries(pageResources, reader.CollectWrappedEntries(resourceBag));
				pageResources = reader.MergeEntries(pageResources, reader.CollectDirectEntries(resourceBag));
				pageResources = reader.MergeEntries(pageResources, reader.CollectArrayEntries(resourceBag));
				pageResources = reader.MergeEntries(pageResources, reader.CollectLinkedEntries(resourceBag));
				pageResources = reader.MergeEntries(pageResources, reader.CollectMixedEntries(resourceBag));
			}
			GraphicsState objectState = graphics.Save();
			AffineTransform matrix = AffineTransform.Identity();
			if (contentBag.ContainsKey2(StringResolver.Decode(-75501347)))
			{
				if (contentBag.GetValue(StringResolver.Decode(-75501347)) is ObjectArray2)
				{
					ObjectArray2 values = contentBag.GetValue(StringResolver.Decode(-75501347)) as ObjectArray2;
					if (values != null)
					{
						// The six numbers are read as the a, b, c, d, e, f entries of an affine
						// matrix; any other value type leaves the identity.
						float m11 = (values[0] as NumericValue).FloatValue();
						float m12 = (values[1] as NumericValue).FloatValue();
						float m21 = (values[2] as NumericValue).FloatValue();
						float m22 = (values[3] as NumericValue).FloatValue();
						float dx = (values[4] as NumericValue).FloatValue();
						float dy = (values[5] as NumericValue).FloatValue();
						matrix = new AffineTransform(m11, m12, m21, m22, dx, dy);
						if (dx != 0f || dy != 0f)
						{
							// The vertical offset is negated, flipping its direction on the
							// drawing surface.
							graphics.TranslateTransform(dx, -dy);
						}
						if (m11 != 0f || m22 != 0f)
						{
							graphics.ScaleTransform(m11, m22);
						}
						// The rotation is estimated by reading m11 as a cosine and m12 as a sine,
						// each rounded to whole degrees. For example, m11 0.5 and m12 0.866 give
						// 60 and 60, so the surface turns by -60. When the two disagree, the sine
						// angle wins unless it is NaN (m12 outside -1..1), then the cosine angle
						// is used; if both are NaN, no rotation is applied.
						double cosAngle = Math.Acos(m11);
						double cosDegrees = Math.Round(57.29577951308232 * cosAngle);
						double sinAngle = Math.Asin(m12);
						double sinDegrees = Math.Round(57.29577951308232 * sinAngle);
						if (cosDegrees == sinDegrees)
						{
							graphics.RotateTransform(-(float)cosDegrees);
						}
						else if (!double.IsNaN(sinDegrees))
						{
							graphics.RotateTransform(-(float)sinDegrees);
						}
						else if (!double.IsNaN(cosDegrees))
						{
							graphics.RotateTransform(-(float)cosDegrees);
						}
					}
				}
			}
			if (resourceBag != null)
			{
				NoOpHelper helper = new NoOpHelper();
				PageRenderer4 renderer = new PageRenderer4(nodes, pageResources, graphics, false, helper, graphics.VisibleClipBounds.Height);
				renderer.GraphicsStack = styles;
				// PushState copies the top style and saves the graphics state; PopState undoes
				// both in reverse order.
				PushState(graphics, renderer);
				// Stack.ToArray lists the top element first, so index 0 is the style just pushed.
				// Its Anchor is kept so it can be put back after rendering.
				AffineTransform baseTransform = styles.ToArray()[0].Anchor;
				// The object matrix is applied before the inherited anchor. The product becomes
				// both the top style's GDI+ transform and its new Anchor, so nested content
				// composes against it.
				AffineTransform combined = matrix * baseTransform;
				styles.ToArray()[0].Transform = new Matrix((float)combined.M11(), (float)combined.M12(), (float)combined.M21(), (float)combined.M22(), (float)combined.M31(), (float)combined.M32());
				styles.ToArray()[0].Anchor = combined;
				if (lastClipName != Name() && contentBag.ContainsKey2(StringResolver.Decode(-75622485)))
				{
					if (contentBag.GetValue(StringResolver.Decode(-75622485)) is ObjectArray2)
					{
						ObjectArray2 box = contentBag.GetValue(StringResolver.Decode(-75622485)) as ObjectArray2;
						float left = (box[0] as NumericValue).FloatValue();
						float top = (box[1] as NumericValue).FloatValue();
						// The box holds two corners, and width and height are their differences.
						// For example, 10, 20, 110, 220 gives a rectangle at (10, 20) of size 100
						// by 200.
						float width = (box[2] as NumericValue).FloatValue() - left;
						float height = (box[3] as NumericValue).FloatValue() - top;
						RectangleF clip = new RectangleF(left, top, width, height);
						AffineTransform handle = styles.ToArray()[0].Handle;
						AffineTransform clipTransform = matrix * baseTransform * handle;
						graphics.PageUnit = GraphicsUnit.Pixel;
						// The transform is reset, then set to the product of matrix, anchor and
						// Handle, so the clip rectangle is placed in the object's own coordinates.
						// Intersect means the clip can only shrink. PopState's Restore undoes both
						// transform and clip, because the state was saved before them.
						graphics.ResetTransform();
						using (Matrix clipMatrix = new Matrix((float)clipTransform.M11(), (float)clipTransform.M12(), (float)clipTransform.M21(), (float)clipTransform.M22(), (float)clipTransform.M31(), (float)clipTransform.M32()))
						{
							graphics.Transform = clipMatrix;
						}
						graphics.SetClip(clip, CombineMode.Intersect);
						lastClipName = Name();
					}
				}
				renderer.IsTransparent = IsTransparent;
				renderer.Opacity = (float)Opacity;
				// UseAlphaBrush is on only for the duration of Render.
				renderer.UseAlphaBrush = true;
				renderer.FontNameMap = fontNameMap;
				renderer.Scale = scale;
				renderer.Render();
				PopState(graphics, renderer);
				renderer.UseAlphaBrush = false;
				// Styles the renderer pushed and left on the stack are popped here, counted by
				// PushedStateCount, returning the caller's stack to its earlier depth.
				while (renderer.PushedStateCount > 0)
				{
					styles.Pop();
					renderer.PushedStateCount--;
				}
				textElements = renderer.TextElements;
				// Puts back the anchor the style had before this object, so sibling objects
				// compose against the original.
				styles.ToArray()[0].Anchor = baseTransform;
			}
			graphics.Restore(objectState);
		}
		return states;
	}

	/// <summary>
	/// Copies every field of the top style so nested drawing inherits it; on an empty stack a
	/// default style is pushed.
	/// </summary>
	private void PushState(Graphics graphics, PageRenderer4 renderer)
	{
		DrawingStyle style = new DrawingStyle();
		if (renderer.GraphicsStack.Count > 0)
		{
			DrawingStyle current = renderer.GraphicsStack.ToArray()[0];
			style.Anchor = current.Anchor;
			style.Opacity = current.Opacity;
			style.Pivot = current.Pivot;
			style.Handle = current.Handle;
			style.Guide = current.Guide;
			style.Transform = current.Transform;
			style.Zoom = current.Zoom;
			style.Layer = current.Layer;
			style.Marker = current.Marker;
			style.SetOffsetX(current.OffsetX());
			style.SetOffsetY(current.OffsetY());
			style.Contrast = current.Contrast;
			style.Brightness = current.Brightness;
		}
		renderer.GraphicsStack.Push(style);
		renderer.SavedStates.Push(graphics.Save());
	}

	/// <summary>
	/// Besides popping and restoring, it clears the outline path and fill-opacity flag so they
	/// don't carry into the next object.
	/// </summary>
	private void PopState(Graphics graphics, PageRenderer4 renderer)
	{
		renderer.GraphicsStack.Pop();
		if (renderer.SavedStates.Count > 0)
		{
			graphics.Restore(renderer.SavedStates.Pop());
		}
		renderer.outlinePath = null;
		renderer.fillUsesOpacity = false;
	}

	private void LoadContentType()
	{
		if (content.ContainsKey2(StringResolver.Decode(-75527467)))
		{
			contentType = (content.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName();
		}
	}
}
/// <summary>
/// A named-object table of document info entries tied to one document. Each setter updates the
/// table and, when a writer is attached, passes the table to it.
/// </summary>
internal sealed class PdfDocumentInfo : NamedObjectTable, IDocumentInfo
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Document2 document;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PdfWriter writer;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private XmlBackedElement metadata;

	/// <summary>
	/// A document is required, and null throws. Without a writer, setters change only this table.
	/// </summary>
	public PdfDocumentInfo(Document2 document)
	{
		if (document == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.document = document;
	}

	internal PdfDocumentInfo(Document2 document, PdfWriter writer, NamedObjectTable source) : base(source)
	{
		if (document == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.document = document;
		this.writer = writer;
		// Resolve runs after the writer is stored so it can use it.
		Resolve(this.writer);
	}

	/// <summary>
	/// Getters return an empty string when the entry is absent or not a TextString.
	/// </summary>
	public string Author()
	{
		TextString value = GetItem(StringResolver.Decode(-75526413)) as TextString;
		if (value != null)
		{
			return value.GetText();
		}
		return string.Empty;
	}

	public void Author(string author)
	{
		// For PDF/A-1b and PDF/A-2b, each call adds the author to the XMP creators list with Add.
		// The info entry is then updated in place, or created if absent.
		if (document.GetConformanceLevel() == PdfConformance2.Pdf_A_1b || document.GetConformanceLevel() == PdfConformance2.Pdf_A_2b)
		{
			XmpMetadata().SchemaWriter().Creators()
				.Add(author);
		}
		TextString value = null;
		if (ContainsName(StringResolver.Decode(-75526413)))
		{
			value = GetItem(StringResolver.Decode(-75526413)) as TextString;
			value.SetText(author);
		}
		else
		{
			value = new TextString(author);
			AddNamedItem(StringResolver.Decode(-75526413), value);
		}
		if (writer != null)
		{
			writer.AppendToContent(this);
		}
	}

	public string Subject()
	{
		TextString value = GetItem(StringResolver.Decode(-75526426)) as TextString;
		if (value != null)
		{
			return value.GetText();
		}
		return string.Empty;
	}

	public void Subject(string subject)
	{
		if (document.GetConformanceLevel() == PdfConformance2.Pdf_A_1b || document.GetConformanceLevel() == PdfConformance2.Pdf_A_2b)
		{
			// The subject becomes the default XMP description.
			XmpMetadata().SchemaWriter().Description()
				.SetDefault(subject);
		}
		TextString value = null;
		if (ContainsName(StringResolver.Decode(-75526426)))
		{
			value = GetItem(StringResolver.Decode(-75526426)) as TextString;
			value.SetText(subject);
		}
		else
		{
			value = new TextString(subject);
			AddNamedItem(StringResolver.Decode(-75526426), value);
		}
		if (writer != null)
		{
			writer.AppendToContent(this);
		}
	}

	public string Keywords()
	{
		TextString value = GetItem(StringResolver.Decode(-75526513)) as TextString;
		if (value != null)
		{
			return value.GetText();
		}
		return string.Empty;
	}

	public void Keywords(string keywords)
	{
		if (document.GetConformanceLevel() == PdfConformance2.Pdf_A_1b || document.GetConformanceLevel() == PdfConformance2.Pdf_A_2b)
		{
			// The whole keywords string is added as a single XMP subject.
			XmpMetadata().SchemaWriter().Subjects()
				.Add(keywords);
		}
		TextString value = null;
		if (ContainsName(StringResolver.Decode(-75526513)))
		{
			value = GetItem(StringResolver.Decode(-75526513)) as TextString;
			value.SetText(keywords);
		}
		else
		{
			value = new TextString(keywords);
			AddNamedItem(StringResolver.Decode(-75526513), value);
		}
		if (writer != null)
		{
			writer.AppendToContent(this);
		}
	}

	public string Title()
	{
		TextString value = GetItem(StringResolver.Decode(-75526485)) as TextString;
		if (value != null)
		{
			return value.GetText();
		}
		return string.Empty;
	}

	public void Title(string title)
	{
		if (document.GetConformanceLevel() == PdfConformance2.Pdf_A_1b || document.GetConformanceLevel() == PdfConformance2.Pdf_A_2b)
		{
			// Unlike the other text setters, a fresh TextString is built and added under the title
			// name on every call, whether or not one exists.
			XmpMetadata().ViewWriter().SetTitle(title);
		}
		TextString value = null;
		value = new TextString(title);
		AddNamedItem(StringResolver.Decode(-75526485), value);
		if (writer != null)
		{
			writer.AppendToContent(this);
		}
	}

	public string Creator()
	{
		TextString value = GetItem(StringResolver.Decode(-75526470)) as TextString;
		if (value != null)
		{
			return value.GetText();
		}
		return string.Empty;
	}

	public void Creator(string creator)
	{
		if (document.GetConformanceLevel() == PdfConformance2.Pdf_A_1b || document.GetConformanceLevel() == PdfConformance2.Pdf_A_2b)
		{
			// The creator is mirrored as the XMP creator tool.
			XmpMetadata().ViewWriter().SetCreatorTool(creator);
		}
		TextString value = null;
		if (ContainsName(StringResolver.Decode(-75526470)))
		{
			value = GetItem(StringResolver.Decode(-75526470)) as TextString;
			value.SetText(creator);
		}
		else
		{
			value = new TextString(creator);
			value.SetText(creator);
			AddNamedItem(StringResolver.Decode(-75526470), value);
		}
		if (writer != null)
		{
			writer.AppendToContent(this);
		}
	}

	/// <summary>
	/// Lookup order: a DateTimeSetting entry if present; otherwise a non-empty text entry parsed by
	/// exact format, then by ParsePdfDate. If everything fails or the entry is missing,
	/// DateTime.Now is returned, so an absent date reads as the current time.
	/// </summary>
	public DateTime CreationDate()
	{
		DateTimeSetting setting = GetItem(StringResolver.Decode(-75526475)) as DateTimeSetting;
		if (setting == null && GetItem(StringResolver.Decode(-75526475)) != null && GetItem(StringResolver.Decode(-75526475)) is TextString)
		{
			TextString value = GetItem(StringResolver.Decode(-75526475)) as TextString;
			if (value != null)
			{
				string text = value.GetText();
				if (text != null && text != string.Empty)
				{
					try
					{
						return DateTime.ParseExact(text, StringResolver.Decode(-75582078), null);
					}
					catch
					{
						try
						{
							return ParsePdfDate(text);
						}
						catch
						{
						}
					}
				}
			}
		}
		if (setting != null)
		{
			return setting.Moment();
		}
		return DateTime.Now;
	}

	public void CreationDate(DateTime date)
	{
		// For PDF/A levels, the date is also written to XMP; the info entry is always set.
		if (document.GetConformanceLevel() == PdfConformance2.Pdf_A_1b || document.GetConformanceLevel() == PdfConformance2.Pdf_A_2b)
		{
			XmpMetadata().PropertyWriter().SetCreateDate(date);
		}
		DateTimeSetting value = new DateTimeSetting(date);
		SetNamed(StringResolver.Decode(-75526475), value);
		if (writer != null)
		{
			writer.AppendToContent(this);
		}
	}

	public DateTime ModificationDate()
	{
		DateTimeSetting setting = GetItem(StringResolver.Decode(-75526568)) as DateTimeSetting;
		if (setting == null && GetItem(StringResolver.Decode(-75526568)) != null && GetItem(StringResolver.Decode(-75526568)) is TextString)
		{
			TextString value = GetItem(StringResolver.Decode(-75526568)) as TextString;
			if (value != null)
			{
				string text = value.GetText();
				if (text != null && text != string.Empty)
				{
					try
					{
						return DateTime.ParseExact(text, StringResolver.Decode(-75582078), null);
					}
					catch
					{
						try
						{
							return ParsePdfDate(text);
						}
						catch
						{
						}
					}
				}
			}
		}
		if (setting != null)
		{
			return setting.Moment();
		}
		return DateTime.Now;
	}

	public void ModificationDate(DateTime date)
	{
		// Like the creation date, the modification date goes to both XMP and the info entry.
		if (document.GetConformanceLevel() == PdfConformance2.Pdf_A_1b || document.GetConformanceLevel() == PdfConformance2.Pdf_A_2b)
		{
			XmpMetadata().PropertyWriter().SetModifyDate(date);
		}
		DateTimeSetting value = new DateTimeSetting(date);
		SetNamed(StringResolver.Decode(-75526568), value);
		if (writer != null)
		{
			writer.AppendToContent(this);
		}
	}

	/// <summary>
	/// The XMP element is created lazily. The first call reuses the trailer's existing element or
	/// creates one and registers it with the document, and hands it to the writer once; later calls
	/// reuse the cached element.
	/// </summary>
	public PdfAXmpBuilder XmpMetadata()
	{
		CatalogBuilder trailer = document.GetTrailer();
		if (metadata == null)
		{
			if (trailer.Destinations() == null)
			{
				metadata = new XmlBackedElement(trailer);
				document.AddObject(metadata);
			}
			else
			{
				metadata = trailer.Destinations();
			}
			if (writer != null)
			{
				writer.AppendToContent(metadata);
			}
		}
		return metadata.GetXmlDocument();
	}

	/// <summary>
	/// Because the getters supply empty strings and DateTime.Now for missing entries, the target
	/// always receives a value for every field. The XML is cloned so the two documents don't share
	/// one metadata tree.
	/// </summary>
	protected internal void CopyTo(IDocumentInfo target)
	{
		if (target == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		target.Subject(Subject());
		target.CreationDate(CreationDate());
		target.ModificationDate(ModificationDate());
		target.Title(Title());
		target.Creator(Creator());
		target.Keywords(Keywords());
		target.Author(Author());
		if (metadata != null)
		{
			XmlDocument xmlDoc = (XmlDocument)metadata.GetXmlDocument().GetXmlDocument().Clone();
			target.XmpMetadata().InitializeFromDocument(xmlDoc);
		}
	}

	/// <summary>
	/// Reads fixed positions after an optional two-character prefix. Digits 0–3 are the year; 4–5,
	/// 6–7, 8–9, 10–11 and 12–13 are month, day, hour, minute and second. Missing trailing fields
	/// default to month 1, day 1 and midnight. Non-digits make int.Parse throw, which the date
	/// getters catch.
	/// </summary>
	internal DateTime ParsePdfDate(string text)
	{
		if (text.StartsWith(StringResolver.Decode(-75581911)))
		{
			text = text.Substring(2);
		}
		DateTime result = default(DateTime);
		int month = 1;
		int day = 1;
		int hour = 0;
		int minute = 0;
		int second = 0;
		int offsetHours = 0;
		int offsetMinutes = 0;
		char c = '\0';
		int year = int.Parse(text.Substring(0, 4));
		if (text.Length >= 6)
		{
			month = int.Parse(text.Substring(4, 2));
			if (text.Length >= 8)
			{
				day = int.Parse(text.Substring(6, 2));
				if (text.Length >= 10)
				{
					hour = int.Parse(text.Substring(8, 2));
					if (text.Length >= 12)
					{
						minute = int.Parse(text.Substring(10, 2));
						if (text.Length >= 14)
						{
							second = int.Parse(text.Substring(12, 2));
						}
					}
				}
			}
		}
		result = new DateTime(year, month, day, hour, minute, second);
		// With no zone part, the value is returned as is, with an unspecified Kind.
		if (text.Length <= 14)
		{
			return result;
		}
		c = text[14];
		if (c == 'Z')
		{
			// ToLocalTime treats an unspecified DateTime as UTC, so 'Z' converts straight to local
			// time.
			return result.ToLocalTime();
		}
		if (text.Length >= 17)
		{
			// Offset hours sit at 15–16 and minutes at 18–19, with one separator character between
			// them. With offset 05 and 30, for example, 5:30 is subtracted to reach UTC; only '-'
			// adds it, and any other sign character subtracts.
			offsetHours = int.Parse(text.Substring(15, 2));
			if (text.Length >= 20)
			{
				offsetMinutes = int.Parse(text.Substring(18, 2));
			}
		}
		TimeSpan timeSpan = new TimeSpan(offsetHours, offsetMinutes, 0);
		if (c == '-')
		{
			result += timeSpan;
		}
		else
		{
			result -= timeSpan;
		}
		return result.ToLocalTime();
	}
}
/// <summary>
/// Turns the operand stack into alternating vertical and horizontal moves that always start
/// vertical. For example, 10 20 30 (odd) gives V10, H20, V30, and 10 20 30 40 (even) gives V10,
/// H20, V30, H40. The stack is cleared afterwards.
/// </summary>
internal sealed class PairSwapOperator : PathBuilder3
{
	public override void Execute(ContentParser2 parser)
	{
		if (parser.GetOperandStack().Count() % 2 == 0)
		{
			while (parser.GetOperandStack().Count() > 0)
			{
				int arg = parser.GetOperandStack().ShiftInt();
				int arg2 = parser.GetOperandStack().ShiftInt();
				PathBuilder3.MoveVertical(parser, arg);
				PathBuilder3.MoveHorizontal(parser, arg2);
			}
		}
		else
		{
			int arg3 = parser.GetOperandStack().ShiftInt();
			PathBuilder3.MoveVertical(parser, arg3);
			while (parser.GetOperandStack().Count() > 0)
			{
				int arg4 = parser.GetOperandStack().ShiftInt();
				int arg5 = parser.GetOperandStack().ShiftInt();
				PathBuilder3.MoveHorizontal(parser, arg4);
				PathBuilder3.MoveVertical(parser, arg5);
			}
		}
		parser.GetOperandStack().Clear();
	}
}
/// <summary>
/// A cursor over a path string. commandChars marks command letters, and the two separator sets
/// split coordinates and points.
/// </summary>
internal sealed class PathDataTokenizer
{
	private char[] coordinateSeparators;
	private char[] pointSeparators;
	private string data;
	private int position;
	private char[] commandChars;
	private char currentCommand;

	/// <summary>
	/// True once no command letter remains at or after the cursor, even if numbers are still left.
	/// </summary>
	internal bool IsAtEnd()
	{
		if (position == data.Length)
		{
			return true;
		}
		return data.IndexOfAny(commandChars, position) == -1;
	}

	internal int Length()
	{
		return data.Length;
	}

	internal int Position()
	{
		return position;
	}

	internal void Position(int value)
	{
		position = value;
	}

	/// <summary>
	/// Jumps to the next command letter, records it and steps past it; if there is none, it returns
	/// '\0' and the position is unchanged.
	/// </summary>
	internal char ReadCommand()
	{
		int num = data.IndexOfAny(commandChars, position);
		if (num == -1)
		{
			return '\0';
		}
		currentCommand = data[num];
		position = num + 1;
		return currentCommand;
	}

	internal char PeekCommand()
	{
		int num = data.IndexOfAny(commandChars, position);
		if (num == -1)
		{
			return '\0';
		}
		return data[num];
	}

	internal void Advance(int count)
	{
		position += count;
	}

	/// <summary>
	/// The advance includes match.Index, so any text before the number is consumed along with it.
	/// </summary>
	internal bool TryReadNumber(out float number)
	{
		number = 0f;
		Match match = Regex.Match(data.Substring(position), StringResolver.Decode(-76000948));
		if (match.Success)
		{
			Advance(match.Index + match.Captures[0].Value.Length);
			number = XamlCanvasRenderer.ParseFloat(match.Captures[0].Value);
			return true;
		}
		return false;
	}

	internal bool TryReadPoint(out PointF point)
	{
		point = PointF.Empty;
		Match match = Regex.Match(data.Substring(position), StringResolver.Decode(-76001498));
		if (match.Success)
		{
			// Refuses when the cursor, or the character after it (unless that is a space), is a
			// letter other than 'L', so a following command isn't consumed as coordinates.
			if (char.IsLetter(data[position]) && data[position] != 'L')
			{
				return false;
			}
			if (data[position + 1] != ' ' && char.IsLetter(data, position + 1) && data[position + 1] != 'L')
			{
				return false;
			}
			string value = match.Captures[0].Value;
			Advance(match.Index + value.Length);
			string[] array = value.Split(coordinateSeparators);
			point = new PointF(XamlCanvasRenderer.ParseFloat(array[0]), XamlCanvasRenderer.ParseFloat(array[1]));
			return true;
		}
		return false;
	}

	internal bool TryReadPoints(out PointF[] points)
	{
		points = null;
		// Skips leading spaces; if the first other character is 'L' or 'l', it returns false so a
		// line command isn't read as a point list.
		for (int i = position; i < data.Length; i++)
		{
			char value = data[i];
			if (value == 'L' || value == 'l')
			{
				return false;
			}
			if (value != ' ')
			{
				break;
			}
		}
		Match match = Regex.Match(data.Substring(position), StringResolver.Decode(-76002062));
		List<PointF> list = new List<PointF>();
		if (match.Success)
		{
			if (char.IsLetter(data[position]) && data[position] != 'C')
			{
				return false;
			}
			if (data[position + 1] != ' ' && char.IsLetter(data, position + 1))
			{
				return false;
			}
			string text = match.Captures[0].Value;
			Advance(match.Index + text.Length);
			// The matched text is normalised by one replacement, split into points, and each point
			// is split into x and y.
			text = text.Replace(StringResolver.Decode(-75683172), StringResolver.Decode(-75670775));
			string[] array = text.Split(pointSeparators);
			for (int j = 0; j < array.Length; j++)
			{
				string[] array2 = array[j].Split(coordinateSeparators);
				list.Add(new PointF(XamlCanvasRenderer.ParseFloat(array2[0]), XamlCanvasRenderer.ParseFloat(array2[1])));
			}
			points = list.ToArray();
			return true;
		}
		return false;
	}

	internal bool TryReadStrings(out string[] values)
	{
		values = null;
		// Unlike the other readers, this one doesn't move the position.
		Match match = Regex.Match(data.Substring(position), StringResolver.Decode(-76002212));
		if (match.Success)
		{
			values = match.Captures[0].Value.Split(pointSeparators);
			return true;
		}
		return false;
	}

	internal PointF[] ReadAllPoints()
	{
		List<PointF> list = new List<PointF>();
		PointF point;
		// Collects points until a command is next or a point fails to parse; it may return an
		// empty array.
		while (!IsCommandNext() && TryReadPoint(out point))
		{
			list.Add(point);
		}
		return list.ToArray();
	}

	/// <summary>
	/// True only when a command letter sits exactly one character ahead; a command at the cursor
	/// itself or further away doesn't count.
	/// </summary>
	private bool IsCommandNext()
	{
		return data.IndexOfAny(commandChars, position) == position + 1;
	}
}
