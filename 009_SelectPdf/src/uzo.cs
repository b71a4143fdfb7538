/*
 * Holds internal building blocks for PDF output that share little state with each other. Label
 * annotations work out alignment, colors, border and inset rectangle, then draw rotated text
 * between a canvas push and pop. Embedded resources buffer their bytes and fill in type, subtype
 * and size/date parameter entries just before being written. A cursor-based scanner reads numbers
 * and points out of path text. Arrow-style line ends are oriented along a polyline's first or last
 * segment and scaled to the pen. Other pieces cover fixed font metrics, a list that mirrors its
 * contents into a document-wide registry, and parsing image-embedded metadata as XML.
 */
using System;

internal sealed class LayerBinding
{
	private ActionReference content;

	private Document2 document;

	public LayerBinding(Document2 document)
	{
		this.document = document;
	}

	public ActionReference Content()
	{
		return content;
	}

	/// <summary>
	/// Storing new content also hands the document trailer to the reader's abno, but only when both
	/// a document and its reader exist; otherwise only the field changes.
	/// </summary>
	public void Content(ActionReference value)
	{
		content = value;
		if (document != null)
		{
			if (document.GetReader() != null)
			{
				document.GetReader().abno((PdfObject)document.GetTrailer());
			}
		}
	}
}
/// <summary>
/// Holds three points that move together: Clone copies all three, and Accept maps each one through
/// the same affine transform.
/// </summary>
internal sealed class BorderStyles : ExpressionNode
{
	private PointD primary;

	private PointD secondary;

	private PointD tertiary;

	public PointD Primary()
	{
		return primary;
	}

	public void Primary(PointD value)
	{
		primary = value;
	}

	public PointD Secondary()
	{
		return secondary;
	}

	public void Secondary(PointD value)
	{
		secondary = value;
	}

	public PointD Tertiary()
	{
		return tertiary;
	}

	public void Tertiary(PointD value)
	{
		tertiary = value;
	}

	public override ExpressionNode Clone()
	{
		BorderStyles clone = new BorderStyles();
		clone.Primary(Primary());
		clone.Secondary(Secondary());
		clone.Tertiary(Tertiary());
		return clone;
	}

	public override void Accept(AffineTransform transform)
	{
		Primary(transform.TransformPoint(Primary()));
		Secondary(transform.TransformPoint(Secondary()));
		Tertiary(transform.TransformPoint(Tertiary()));
	}
}
/// <summary>
/// Font metrics that all scale linearly with FontSize(). With a size of 10, line height is 9.63,
/// ascent 8.2 and descent -1.43, and spacing is always zero.
/// </summary>
internal sealed class FontSizing : FontBase
{
	public override float LineHeight()
	{
		return 0.963f * FontSize();
	}

	public override int[] GetCharWidths()
	{
		return LookupTables3.atdr;
	}

	public override string GetDefaultName()
	{
		return StringResolver.Decode(-75518326);
	}

	protected internal override float Ascent()
	{
		return 0.82f * FontSize();
	}

	protected internal override float Descent()
	{
		return -0.143f * FontSize();
	}

	protected internal override float Spacing()
	{
		return 0f;
	}

	/// <summary>
	/// The System.Drawing font uses the same decoded family name as GetDefaultName, at the current
	/// size and regular style.
	/// </summary>
	public override System.Drawing.Font __n25aaf22575e1fedbb82e114f()
	{
		string familyName = StringResolver.Decode(-75518326);
		return new System.Drawing.Font(familyName, FontSize(), System.Drawing.FontStyle.Regular);
	}
}
internal sealed class LabelItem2 : AnnotationBase2
{
	private HighlightMode layout;

	private string caption;

	private string tooltip;

	/// <summary>
	/// Starts as an empty string rather than null, and the setter ignores null, so Footnote() never
	/// returns null.
	/// </summary>
	private string footnote = string.Empty;

	public LabelItem2()
	{
	}

	public HighlightMode Layout()
	{
		return layout;
	}

	public void Layout(HighlightMode value)
	{
		layout = value;
	}

	public string Caption()
	{
		return caption;
	}

	/// <summary>
	/// Null is ignored rather than stored, so a caption once set can be replaced but never cleared
	/// to null; Tooltip and Footnote behave the same way.
	/// </summary>
	public void Caption(string value)
	{
		if (value != null)
		{
			caption = value;
		}
	}

	public string Tooltip()
	{
		return tooltip;
	}

	public void Tooltip(string value)
	{
		if (value != null)
		{
			tooltip = value;
		}
	}

	public string Footnote()
	{
		return footnote;
	}

	public void Footnote(string value)
	{
		if (value != null)
		{
			footnote = value;
		}
	}

	/// <summary>
	/// Runs the base XML load first, then looks for a child element that holds the footnote. Its
	/// first matching child supplies the text, and a second child name is tried only when the first
	/// is absent; if neither exists, the footnote keeps its previous value.
	/// </summary>
	internal void LoadFromXml4(System.Xml.XmlNode node)
	{
		Node = node;
		LoadFromXml(node);
		if (node[StringResolver.Decode(-75634055)] != null)
		{
			if (node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)] != null)
			{
				Footnote(node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)].InnerText);
			}
			else if (node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75950910)] != null)
			{
				Footnote(node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75950910)].InnerText);
			}
		}
	}

	/// <summary>
	/// Draws the label into bounds. Alignment comes from the content when there is any, otherwise
	/// from the label's own settings. Text is black unless GetColor().aivf() is false, in which
	/// case the label color is used. Border and background come only from a visible additional
	/// action.
	/// </summary>
	internal void Draw(PageCanvas canvas, System.Drawing.RectangleF bounds)
	{
		Pen2 pen = null;
		int borderWidth = 0;
		Paragraph2 paragraph = new Paragraph2();
		paragraph.icv((VerticalAlignment)((GetContent() == null) ? GetVerticalAlign() : GetContent().ashs()));
		paragraph.icv(MapAlignment((GetContent() == null) ? GetHorizontalAlign() : GetContent().ashr()));
		CloneableNode fill = ColorBrushCache.GetBlack();
		if (!GetColor().aivf())
		{
			fill = new ColorStyle(GetColor());
		}
		CloneableNode background = null;
		pen = null;
		BorderStyle2 borderStyle = BorderStyle2.Solid;
		borderWidth = 0;
		// Hidden and Invisible actions contribute nothing, so the label is then drawn with no
		// background, no pen and a zero border width.
		if (GetAdditionalAction() != null && GetAdditionalAction().psu() != Visibility.Hidden && GetAdditionalAction().psu() != Visibility.Invisible)
		{
			background = GetAdditionalAction().pss(bounds);
			pen = GetAdditionalAction().ptd();
			borderStyle = GetAdditionalAction().ptc();
			borderWidth = (int)GetAdditionalAction().pta();
		}
		// When the action gives no width but does give a pen, the pen's DashScale is used,
		// truncated to an int, so 2.7 becomes 2.
		if (borderWidth == 0 && pen != null)
		{
			borderWidth = (int)pen.DashScale();
		}
		System.Drawing.SizeF size = ComputeSize();
		System.Drawing.PointF location = bounds.Location;
		float x = location.X + GetFormat().acfc();
		location = bounds.Location;
		// The text rectangle starts at bounds.Location and takes its size from ComputeSize(), not
		// from bounds, inset by the format margins. With bounds at (10,20), size 100x40, acfc=2,
		// acfe=3, acfd=1 and acff=4, it becomes (12,21) with size 95x35.
		System.Drawing.RectangleF rect = new System.Drawing.RectangleF(new System.Drawing.PointF(x, location.Y + GetFormat().acfd()), new System.Drawing.SizeF(size.Width - (GetFormat().acfe() + GetFormat().acfc()), size.Height - (GetFormat().acfd() + GetFormat().acff())));
		RenderState2 state;
		if (GetContent() != null && GetContent().ashp() != string.Empty)
		{
			UseSystemFont(GetContent().ashp());
		}
		// The state is pushed before drawing and popped after, so any rotation applied while
		// drawing does not leak into later canvas output.
		canvas.PushState();
		state = new RenderState2(rect, background, fill, pen, borderStyle, borderWidth, (CloneableNode)null, GetRotationDegrees());
		BorderPainter.DrawRotatedString(canvas, state, (GetContent() != null) ? GetContent().ashp() : string.Empty, GetFont(), paragraph);
		canvas.PopState();
	}
}
internal class ResourceSource : BufferedPayload
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private string location;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private System.IO.Stream stream;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte[] data;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private string mimeType;

	/// <summary>
	/// A null location and an empty location are rejected with separate exceptions.
	/// </summary>
	public ResourceSource(string location)
		: base()
	{
		if (location == null)
		{
			throw new System.Exception(StringResolver.Decode(-75902555));
		}
		if (location.Length == 0)
		{
			throw new System.Exception(StringResolver.Decode(-75891585));
		}
		this.location = location;
	}

	/// <summary>
	/// Reads the whole stream into memory right away. Seekable streams go through the shared
	/// helper; others are copied in 81920-byte chunks until Read returns 0. The stream is kept so
	/// it can be closed once its bytes are loaded for writing.
	/// </summary>
	internal ResourceSource(System.IO.Stream stream)
		: base()
	{
		if (stream == null)
		{
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		this.stream = stream;
		if (stream.CanSeek)
		{
			data = DrawingHelpers.ReadStreamBytes(stream);
			return;
		}
		System.IO.MemoryStream memoryStream = new System.IO.MemoryStream();
		byte[] array = new byte[81920];
		int count;
		while ((count = stream.Read(array, 0, array.Length)) > 0)
		{
			memoryStream.Write(array, 0, count);
		}
		data = memoryStream.ToArray();
	}

	public string MimeType()
	{
		return mimeType;
	}

	public void MimeType(string value)
	{
		mimeType = value;
	}

	public string Location()
	{
		return location;
	}

	public void Location(string value)
	{
		if (location != value)
		{
			location = value;
		}
	}

	protected System.IO.Stream GetStream()
	{
		return stream;
	}

	protected byte[] GetBytes()
	{
		return data;
	}

	/// <summary>
	/// Metadata and bytes are prepared just before writing. After the base write, the buffered
	/// bytes are dropped by loading null, so the resource object no longer holds the content.
	/// </summary>
	public override void WriteTo(CompressingWriter writer)
	{
		if (writer == null)
		{
			throw new System.Exception(StringResolver.Decode(-75901133));
		}
		InitializeMetadata();
		base.WriteTo(writer);
		base.LoadBytes((byte[])null);
	}

	/// <summary>
	/// Adds each dictionary entry only when it is absent, so values set earlier are kept. The
	/// subtype is added only when a MIME type is set, with one character sequence in it replaced
	/// first. Bytes come from the in-memory data when there is no location, otherwise from the file
	/// if it exists.
	/// </summary>
	protected virtual void InitializeMetadata()
	{
		if (!ContainsName(StringResolver.Decode(-75527449)))
		{
			ObjectUri type = new ObjectUri(StringResolver.Decode(-75527438));
			AddNamedItem(StringResolver.Decode(-75527449), (PdfObject)type);
		}
		if (!ContainsName(StringResolver.Decode(-75527467)) && !string.IsNullOrEmpty(mimeType))
		{
			string text = mimeType.Replace(StringResolver.Decode(-75671065), StringResolver.Decode(-75601263));
			AddNamedItem(StringResolver.Decode(-75527467), (PdfObject)new ObjectUri(text));
		}
		// With no location and no data, File.Exists(null) returns false, so no bytes are loaded at
		// all.
		if (Location() == null && data != null)
		{
			LoadBytes(data);
			if (GetStream() != null)
			{
				GetStream().Close();
			}
		}
		else if (System.IO.File.Exists(Location()))
		{
			using (System.IO.FileStream fileStream = System.IO.File.OpenRead(Location()))
			{
				LoadBytes(DrawingHelpers.ReadStreamBytes((System.IO.Stream)fileStream));
			}
		}
		// The parameter dictionary is built only once. Because it comes after the loading steps
		// above, the size entry uses the bytes just loaded.
		if (ContainsName(StringResolver.Decode(-75527551)))
		{
			return;
		}
		NamedObjectTable parameters = new NamedObjectTable();
		ObjectUri sizeKey = new ObjectUri(StringResolver.Decode(-75527534));
		parameters[sizeKey] = (PdfObject)new FixedValue((long)ToBytes().Length);
		ObjectUri creationKey = new ObjectUri(StringResolver.Decode(-75526475));
		// Creation and modification dates are both set to the local time at write, not to anything
		// read from the file.
		parameters[creationKey] = (PdfObject)new DateTimeSetting(System.DateTime.Now);
		ObjectUri modificationKey = new ObjectUri(StringResolver.Decode(-75526568));
		parameters[modificationKey] = (PdfObject)new DateTimeSetting(System.DateTime.Now);
		AddNamedItem(StringResolver.Decode(-75527551), (PdfObject)parameters);
	}
}
internal sealed class TextScanner2
{
	private char[] coordinateSeparators;

	private char[] pointSeparators;

	private string text;

	private int position;

	private char[] delimiters;

	private char lastDelimiter;

	/// <summary>
	/// True at the end of the text, and also when no delimiter remains from the cursor onward, even
	/// if other characters are left.
	/// </summary>
	internal bool ReachedEnd()
	{
		if (position == text.Length)
		{
			return true;
		}
		return text.IndexOfAny(delimiters, position) == -1;
	}

	internal int Length()
	{
		return text.Length;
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
	/// Moves the cursor just past the next delimiter and returns it, or returns '\0' without moving
	/// when none remains. PeekDelimiter finds the same character but leaves the cursor where it is.
	/// </summary>
	internal char NextDelimiter()
	{
		int num = text.IndexOfAny(delimiters, position);
		if (num == -1)
		{
			return '\0';
		}
		lastDelimiter = text[num];
		position = num + 1;
		return lastDelimiter;
	}

	internal char PeekDelimiter()
	{
		int num = text.IndexOfAny(delimiters, position);
		if (num == -1)
		{
			return '\0';
		}
		return text[num];
	}

	internal void Advance(int count)
	{
		position += count;
	}

	/// <summary>
	/// Matches from the cursor onward and advances past the match, including any text skipped
	/// before it, so the cursor ends just after the number read.
	/// </summary>
	internal bool TryReadNumber(out float value)
	{
		value = 0f;
		System.Text.RegularExpressions.Match match = System.Text.RegularExpressions.Regex.Match(text.Substring(position), StringResolver.Decode(-76000948));
		if (match.Success)
		{
			Advance(match.Index + match.Captures[0].Value.Length);
			value = FixedPageRenderer.ParseFloat(match.Captures[0].Value);
			return true;
		}
		return false;
	}

	/// <summary>
	/// A leading letter other than 'L' stops the read, as does a letter other than 'L' directly
	/// after the first character. That way a new command letter is not consumed as part of a
	/// coordinate pair.
	/// </summary>
	internal bool TryReadPoint(out System.Drawing.PointF point)
	{
		point = System.Drawing.PointF.Empty;
		System.Text.RegularExpressions.Match match = System.Text.RegularExpressions.Regex.Match(text.Substring(position), StringResolver.Decode(-76001498));
		if (match.Success)
		{
			if (char.IsLetter(text[position]) && text[position] != 'L')
			{
				return false;
			}
			if (!object.Equals(' ', text[position + 1]) && char.IsLetter(text, position + 1) && text[position + 1] != 'L')
			{
				return false;
			}
			string value = match.Captures[0].Value;
			Advance(match.Index + value.Length);
			// The matched text is split on the coordinate separators; the first two parts become X
			// and Y.
			string[] array = value.Split(coordinateSeparators);
			point = new System.Drawing.PointF(FixedPageRenderer.ParseFloat(array[0]), FixedPageRenderer.ParseFloat(array[1]));
			return true;
		}
		return false;
	}

	/// <summary>
	/// Reads a run of points for a curve command. It first fails if the first non-space character
	/// is 'L' or 'l', so line commands are left to TryReadPoint. Each point group is split on the
	/// point separators and then on the coordinate separators.
	/// </summary>
	internal bool TryReadPoints(out System.Drawing.PointF[] points)
	{
		points = null;
		int num;
		for (int i = position; i < text.Length; i++)
		{
			char c = text[i];
			if (c == 'L' || c == 'l')
			{
				return false;
			}
			if (c != ' ')
			{
				break;
			}
		}
		System.Text.RegularExpressions.Match match = System.Text.RegularExpressions.Regex.Match(text.Substring(position), StringResolver.Decode(-76002062));
		System.Collections.Generic.List<System.Drawing.PointF> list = new System.Collections.Generic.List<System.Drawing.PointF>();
		if (match.Success)
		{
			if (char.IsLetter(text[position]) && text[position] != 'C')
			{
				return false;
			}
			if (!object.Equals(' ', text[position + 1]) && char.IsLetter(text, position + 1))
			{
				return false;
			}
			string value = match.Captures[0].Value;
			Advance(match.Index + value.Length);
			value = value.Replace(StringResolver.Decode(-75683172), StringResolver.Decode(-75670775));
			string[] array = value.Split(pointSeparators);
			for (num = 0; num < array.Length; num++)
			{
				list.Add(new System.Drawing.PointF(FixedPageRenderer.ParseFloat(array[num].Split(coordinateSeparators)[0]), FixedPageRenderer.ParseFloat(array[num].Split(coordinateSeparators)[1])));
			}
			points = list.ToArray();
			return true;
		}
		return false;
	}

	/// <summary>
	/// Unlike the other readers, this one does not move the cursor on success.
	/// </summary>
	internal bool TryReadStrings(out string[] values)
	{
		values = null;
		System.Text.RegularExpressions.Match match = System.Text.RegularExpressions.Regex.Match(text.Substring(position), StringResolver.Decode(-76002212));
		if (match.Success)
		{
			values = match.Captures[0].Value.Split(pointSeparators);
			return true;
		}
		return false;
	}

	/// <summary>
	/// Collects points until one fails to read or a delimiter sits right after the cursor. An empty
	/// array means no point was found.
	/// </summary>
	internal System.Drawing.PointF[] ReadPoints()
	{
		System.Collections.Generic.List<System.Drawing.PointF> list = new System.Collections.Generic.List<System.Drawing.PointF>();
		while (!DelimiterFollows() && TryReadPoint(out System.Drawing.PointF point))
		{
			list.Add(point);
		}
		return list.ToArray();
	}

	private bool DelimiterFollows()
	{
		// True only when the next delimiter is exactly one character past the cursor.
		return text.IndexOfAny(delimiters, position) == position + 1;
	}
}
/// <summary>
/// A collection that mirrors every add, insert, remove and replacement into the owning document's
/// object registry, so the registry tracks the same items as the list.
/// </summary>
[Serializable]
internal class NotifyingList : ImageFrameCollection
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Document2 document;

	public NotifyingList(Document2 document)
	{
		if (document == null)
		{
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		this.document = document;
	}

	internal Document2 Owner()
	{
		return document;
	}

	protected ImageFrameCollection CreateTracker()
	{
		return Owner().GetObjectRegistry();
	}

	public override void AddItem(PdfObject item)
	{
		base.AddItem(item);
		CreateTracker().AddItem(item);
	}

	public override void InsertItem(int index, PdfObject item)
	{
		if (item == null)
		{
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		base.InsertItem(index, item);
		CreateTracker().AddItem(item);
	}

	public override bool RemoveItem(PdfObject item)
	{
		if (item == null)
		{
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		bool result = base.RemoveItem(item);
		CreateTracker().RemoveItem(item);
		return result;
	}

	/// <summary>
	/// Each non-null item is unregistered before the base list is cleared, because after clearing
	/// the items could no longer be reached.
	/// </summary>
	public override void RemoveAllItems()
	{
		for (int i = 0, count = Count; i < count; i++)
		{
			PdfObject item = this[i];
			if (item != null)
			{
				CreateTracker().RemoveItem(item);
			}
		}
		base.RemoveAllItems();
	}

	/// <summary>
	/// Handles a slot being replaced. The base runs first, then both items must be non-null. The
	/// old item is unregistered before the new one is registered, so the registry swaps one for the
	/// other.
	/// </summary>
	protected override void OnItemAdded(int index, PdfObject oldItem, PdfObject newItem)
	{
		base.OnItemAdded(index, oldItem, newItem);
		if (oldItem == null)
		{
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		if (newItem == null)
		{
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		CreateTracker().RemoveItem(oldItem);
		CreateTracker().AddItem(newItem);
	}
}
/// <summary>
/// Subclasses implement Paint; both Draw overloads check the canvas and end in DrawAt.
/// </summary>
public abstract class ShapePainter
{
	protected abstract void Paint(PageCanvas canvas);

	public void Draw(PageCanvas canvas)
	{
		if (canvas == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75624241));
		}
		Draw(canvas, System.Drawing.PointF.Empty);
	}

	public void Draw(PageCanvas canvas, System.Drawing.PointF offset)
	{
		if (canvas == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75624230));
		}
		DrawAt(canvas, offset.X, offset.Y);
	}

	/// <summary>
	/// The canvas is moved and later restored only for a non-zero offset. With a zero offset, Paint
	/// runs directly on the current state with no push.
	/// </summary>
	public virtual void DrawAt(PageCanvas canvas, float x, float y)
	{
		RenderContext state = null;
		bool translate = x != 0f || y != 0f;
		if (translate)
		{
			state = canvas.PushState();
			canvas.MoveTo(x, y);
		}
		Paint(canvas);
		if (translate)
		{
			canvas.RestoreState(state);
		}
	}
}
internal sealed class DocumentReader2
{
	private System.IO.Stream metadataStream;

	/// <summary>
	/// Rewinds the stream and picks a metadata extractor by format name. An unrecognized format
	/// leaves metadataStream null, so ParseDocument returns null.
	/// </summary>
	internal DocumentReader2(System.IO.Stream stream, string format)
	{
		stream.Position = 0L;
		if (format == StringResolver.Decode(-75601364))
		{
			metadataStream = new JpegExifReader(stream, true).GetMemoryStream();
		}
		else if (format == StringResolver.Decode(-75601349))
		{
			metadataStream = new BitmapStreamDecoder(stream, true).GetMemoryStream();
		}
		else if (format == StringResolver.Decode(-75601359))
		{
			metadataStream = new TiffDirectoryReader(stream).Filter();
		}
		else if (format == StringResolver.Decode(-75600948))
		{
			metadataStream = new GifExtensionFilter(stream).Filter();
		}
	}

	internal DocumentReader2(System.IO.Stream stream)
	{
		metadataStream = stream;
	}

	/// <summary>
	/// Rewinds the metadata and loads it as XML. With XmlResolver set to null, external resources
	/// referenced by the XML are not fetched. Any load error is caught and yields null, just as a
	/// missing stream does.
	/// </summary>
	internal PdfaMetadataWriter ParseDocument()
	{
		if (metadataStream != null)
		{
			metadataStream.Position = 0L;
			try
			{
				System.Xml.XmlDocument xmlDocument = new System.Xml.XmlDocument();
				xmlDocument.XmlResolver = null;
				xmlDocument.Load(metadataStream);
				return new PdfaMetadataWriter(xmlDocument);
			}
			catch (System.Exception)
			{
			}
		}
		return null;
	}
}
internal sealed class LineDecoration
{
	private BezierPath fillPath;

	private BezierPath strokePath;

	private LineCapKind outline;

	private LineJoinKind fill;

	private LineCapKind startOutline;

	private LineCapKind endOutline;

	private float width;

	private float scale = 1f;

	public LineDecoration(BezierPath fillPath, BezierPath strokePath)
	{
		this.fillPath = fillPath;
		this.strokePath = strokePath;
	}

	public LineDecoration(BezierPath fillPath, BezierPath strokePath, LineCapKind outline)
	{
		this.fillPath = fillPath;
		this.strokePath = strokePath;
		this.outline = outline;
	}

	public LineDecoration(BezierPath fillPath, BezierPath strokePath, LineCapKind outline, float width)
	{
		this.fillPath = fillPath;
		this.strokePath = strokePath;
		this.outline = outline;
		this.width = width;
	}

	public LineCapKind Outline()
	{
		return outline;
	}

	public void Outline(LineCapKind value)
	{
		outline = value;
	}

	public float Width()
	{
		return width;
	}

	public void Width(float value)
	{
		width = value;
	}

	public LineJoinKind Fill()
	{
		return fill;
	}

	public void Fill(LineJoinKind value)
	{
		fill = value;
	}

	public float Scale()
	{
		return scale;
	}

	public void Scale(float value)
	{
		scale = value;
	}

	public void SetOutlines(LineCapKind start, LineCapKind end)
	{
		startOutline = start;
		endOutline = end;
	}

	/// <summary>
	/// Draws the decoration at the start or end of a polyline, which needs at least two points. The
	/// fill path's point array is used when there is one, otherwise the stroke path's; with neither
	/// path nothing is drawn and no state is pushed.
	/// </summary>
	internal void Draw(PageCanvas canvas, System.Drawing.PointF[] points, Pen2 pen, bool atStart)
	{
		System.Drawing.PointF[] array = null;
		if (fillPath != null)
		{
			array = fillPath.GetPoints();
		}
		else if (strokePath != null)
		{
			array = strokePath.GetPoints();
		}
		if (array == null)
		{
			return;
		}
		RenderContext state = canvas.PushState();
		System.Drawing.PointF from = System.Drawing.PointF.Empty;
		System.Drawing.PointF tip = System.Drawing.PointF.Empty;
		if (atStart)
		{
			from = points[1];
			tip = points[0];
		}
		else
		{
			from = points[points.Length - 2];
			tip = points[points.Length - 1];
		}
		float num = from.X - tip.X;
		float num2 = from.Y - tip.Y;
		float num3 = (float)System.Math.Sqrt(num * num + num2 * num2);
		// Atan alone gives only -90..90 degrees, so pi is added when the segment's x component is
		// negative. For a tip at (0,0) and from-point (-10,0), the angle is pi, and 270 degrees is
		// passed to SetLeading after the 90 offset; a from-point of (10,0) gives 90.
		float num5 = (float)System.Math.Atan(num2 / num);
		if (num / num3 < 0f)
		{
			num5 += (float)Math.PI;
		}
		canvas.MoveTo(tip.X, tip.Y);
		canvas.SetLeading((float)((double)num5 * 180.0 / Math.PI) + 90f);
		// Both paths are scaled by half the pen's DashScale, so the decoration grows with the line
		// width; a DashScale of 4 scales by 2.
		float halfWidth = pen.DashScale() / 2f;
		if (fillPath != null)
		{
			fillPath.Scale(halfWidth, halfWidth);
			canvas.FillPath((CloneableNode)new ColorStyle(pen.Color()), fillPath);
			if (halfWidth != 0f)
			{
				fillPath.Scale(1f / halfWidth, 1f / halfWidth);
			}
		}
		if (strokePath != null)
		{
			strokePath.Scale(halfWidth, halfWidth);
			// The outline pen copies the color, width, caps and cap brushes from the line's pen,
			// so the decoration's stroke looks like the line it ends.
			Pen2 outlinePen = new Pen2((CloneableNode)new ColorStyle(pen.Color()), pen.DashScale());
			outlinePen.StartCap(pen.StartCap());
			outlinePen.EndCap(pen.EndCap());
			outlinePen.EndCapBrush(pen.EndCapBrush());
			outlinePen.StartCapBrush(pen.StartCapBrush());
			canvas.StrokePath(outlinePen, strokePath);
			if (halfWidth != 0f)
			{
				strokePath.Scale(1f / halfWidth, 1f / halfWidth);
			}
		}
		canvas.RestoreState(state);
	}
}
