/*
 * Walks the font and form resources of page templates and, for embedded composite fonts, writes
 * into the font descriptor a bitmap of the glyph ids that have outlines. It also imports an
 * existing page as a template and reads grouped curve operands from page content. PdfPage5 loads a
 * page through a PdfWriter and, in CreateContent, joins its child streams into a DrawingElement
 * that carries the writer and a clone of the page's margins. PdfAnnotationWalker.WalkRoots later
 * takes such elements, reads back those two values and walks their resources. Every dictionary
 * lookup goes through Resolve, so the writer follows indirect references when one is present.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Runtime.CompilerServices;

internal static class PdfAnnotationWalker
{
	/// <summary>
	/// Compares by object identity, so two distinct objects with equal contents count as different
	/// keys. RuntimeHelpers.GetHashCode ignores any overridden GetHashCode, which keeps hashing
	/// consistent with Equals.
	/// </summary>
	private sealed class ReferenceComparer<T> : IEqualityComparer<T> where T : class
	{
		public bool Equals(T a, T c)
		{
			return (object)a == (object)c;
		}

		public int GetHashCode(T a)
		{
			return RuntimeHelpers.GetHashCode(a);
		}
	}

	/// <summary>
	/// Both visited sets are created once and shared by every element, so a font or form reached
	/// from several templates is processed only once per call. Null elements are skipped.
	/// </summary>
	public static void WalkRoots(IEnumerable<DrawingElement> elements)
	{
		if (elements == null)
		{
			return;
		}
		Dictionary<BufferedPayload, bool> dictionary = new Dictionary<BufferedPayload, bool>(new ReferenceComparer<BufferedPayload>());
		Dictionary<NamedObjectTable, bool> dictionary2 = new Dictionary<NamedObjectTable, bool>(new ReferenceComparer<NamedObjectTable>());
		foreach (DrawingElement item in elements)
		{
			if (item != null)
			{
				// The element's margins, read through ILayoutMetrics, act as the root resource
				// table, and asde() supplies the writer used for resolving.
				WalkResources((NamedObjectTable)((ILayoutMetrics)item).GetMargins(), item.asde(), dictionary, dictionary2, 0);
			}
		}
	}

	private static void WalkResources(NamedObjectTable resources, PdfWriter writer, Dictionary<BufferedPayload, bool> visitedForms, Dictionary<NamedObjectTable, bool> visitedFonts, int depth)
	{
		// The depth cap of 32 bounds recursion through nested forms. Cycles are already stopped by
		// visitedForms.
		if (resources == null || depth > 32)
		{
			return;
		}
		NamedObjectTable fonts = Resolve(resources.GetItem(StringResolver.Decode(-75596960)), writer) as NamedObjectTable;
		if (fonts != null)
		{
			foreach (object item in (IEnumerable)fonts.GetKeys())
			{
				ObjectUri name = item as ObjectUri;
				if (name == null)
				{
					continue;
				}
				NamedObjectTable font = Resolve(fonts[name], writer) as NamedObjectTable;
				// A font is marked visited before it is updated, so a font that throws is not
				// tried again. The empty catch lets one unreadable font leave the rest of the walk
				// unaffected.
				if (font != null && !visitedFonts.ContainsKey(font))
				{
					visitedFonts[font] = true;
					try
					{
						UpdateGlyphSet(font, writer);
					}
					catch
					{
					}
				}
			}
		}
		NamedObjectTable forms = Resolve(resources.GetItem(StringResolver.Decode(-75517593)), writer) as NamedObjectTable;
		if (forms == null)
		{
			return;
		}
		foreach (object item2 in (IEnumerable)forms.GetKeys())
		{
			ObjectUri formName = item2 as ObjectUri;
			if (!(formName == null))
			{
				BufferedPayload form = Resolve(forms[formName], writer) as BufferedPayload;
				if (form != null && !visitedForms.ContainsKey(form))
				{
					ObjectUri subtype = Resolve(form.GetItem(StringResolver.Decode(-75527467)), writer) as ObjectUri;
					// A form is recursed into only when its subtype equals one specific name.
					// Other streams are skipped and are not marked visited.
					if (!(subtype == null) && subtype.GetPath() == StringResolver.Decode(-75759573))
					{
						visitedForms[form] = true;
						WalkResources(Resolve(form.GetItem(StringResolver.Decode(-75517609)), writer) as NamedObjectTable, writer, visitedForms, visitedFonts, depth + 1);
					}
				}
			}
		}
	}

	/// <summary>
	/// Gives up silently at the first structural mismatch: the wrong font subtype, anything other
	/// than exactly one descendant, the wrong descendant type, a mapping entry that is present but
	/// not the expected name, a descriptor that already has the bitmap entry, or no font file
	/// stream. The descriptor is only written at the end, so a failure never leaves it
	/// half-updated.
	/// </summary>
	private static void UpdateGlyphSet(NamedObjectTable font, PdfWriter writer)
	{
		ObjectUri subtype = Resolve(font.GetItem(StringResolver.Decode(-75527467)), writer) as ObjectUri;
		if (subtype == null || subtype.GetPath() != StringResolver.Decode(-75528626))
		{
			return;
		}
		PdfArray descendants = Resolve(font.GetItem(StringResolver.Decode(-75518283)), writer) as PdfArray;
		if (descendants == null || descendants.Count != 1)
		{
			return;
		}
		NamedObjectTable descendant = Resolve(descendants[0], writer) as NamedObjectTable;
		if (descendant == null)
		{
			return;
		}
		ObjectUri descendantType = Resolve(descendant.GetItem(StringResolver.Decode(-75527467)), writer) as ObjectUri;
		if (descendantType == null || descendantType.GetPath() != StringResolver.Decode(-75518352))
		{
			return;
		}
		ObjectUri glyphMap = Resolve(descendant.GetItem(StringResolver.Decode(-75518821)), writer) as ObjectUri;
		// A missing mapping entry is accepted. Only an entry that is present and differs from the
		// expected name stops the update.
		if (descendant.GetItem(StringResolver.Decode(-75518821)) != null && (glyphMap == null || glyphMap.GetPath() != StringResolver.Decode(-75517994)))
		{
			return;
		}
		NamedObjectTable descriptor = Resolve(descendant.GetItem(StringResolver.Decode(-75518369)), writer) as NamedObjectTable;
		if (descriptor == null || descriptor.GetItem(StringResolver.Decode(-75601329)) != null)
		{
			return;
		}
		BufferedPayload fontFile = Resolve(descriptor.GetItem(StringResolver.Decode(-75518368)), writer) as BufferedPayload;
		if (fontFile == null)
		{
			return;
		}
		fontFile.WriteValues();
		bool[] array = ReadGlyphPresence(fontFile.ToBytes());
		if (array == null)
		{
			return;
		}
		// num ends as the highest glyph index that has an outline, or -1 when none does.
		int num = -1;
		for (int i = 0; i < array.Length; i++)
		{
			if (array[i])
			{
				num = i;
			}
		}
		// Indices listed in the descendant's array are marked present even without an outline, and
		// they can raise num. Indices outside the outline array are ignored.
		foreach (int item in ExpandIndexList(Resolve(descendant.GetItem(StringResolver.Decode(-75685414)), writer) as PdfArray, writer))
		{
			if (item >= 0 && item < array.Length)
			{
				array[item] = true;
				if (item > num)
				{
					num = item;
				}
			}
		}
		if (num < 0)
		{
			return;
		}
		// Bits are packed from the most significant bit first. For example, glyphs 0 and 9 present
		// give num 9 and a 2-byte array: byte 0 is 128 (bit for glyph 0) and byte 1 is 128 >> 1 =
		// 64 (bit for glyph 9).
		byte[] array2 = new byte[num / 8 + 1];
		for (int j = 0; j <= num; j++)
		{
			if (array[j])
			{
				array2[j / 8] |= (byte)(128 >> j % 8);
			}
		}
		BufferedPayload glyphSet = new BufferedPayload();
		glyphSet.SetBytes(array2);
		descriptor.SetNamed(StringResolver.Decode(-75601329), new WrappedSource(glyphSet));
	}

	/// <summary>
	/// Flattens the index array, which mixes two forms: "start [v0 v1 ...]" covers start, start+1
	/// and so on, one index per value; "first last v" covers first through last inclusive. For
	/// example, [3 [a b c] 10 12 w] yields 3, 4, 5, 10, 11, 12. Parsing stops at the first element
	/// that fits neither form, and at most 65536 indices are collected.
	/// </summary>
	private static List<int> ExpandIndexList(PdfArray a, PdfWriter writer)
	{
		List<int> list = new List<int>();
		if (a == null)
		{
			return list;
		}
		int i = 0;
		while (i < a.Count)
		{
			FixedValue first = Resolve(a[i], writer) as FixedValue;
			if (first == null)
			{
				break;
			}
			int num = (int)PdfWriter.GetNumericValue(first);
			PdfArray values = ((i + 1 < a.Count) ? (Resolve(a[i + 1], writer) as PdfArray) : null);
			if (values != null)
			{
				for (int j = 0; j < values.Count && list.Count < 65536; j++)
				{
					list.Add(num + j);
				}
				i += 2;
				continue;
			}
			FixedValue last = ((i + 1 < a.Count) ? (Resolve(a[i + 1], writer) as FixedValue) : null);
			// The range form needs a third element after first and last. That element is skipped
			// and does not affect the indices produced.
			if (last == null || i + 2 >= a.Count)
			{
				break;
			}
			int num2 = (int)PdfWriter.GetNumericValue(last);
			for (int k = num; k <= num2 && list.Count < 65536; k++)
			{
				list.Add(k);
			}
			i += 3;
		}
		return list;
	}

	/// <summary>
	/// Parses the font program's table directory of 16-byte records starting at offset 12; the
	/// count is read at offset 4, each tag sits at +0, its offset at +8 and its length at +12.
	/// Returns null for short data, an unknown header value, a truncated directory or any of the
	/// three required tables missing. On success the result holds one flag per glyph.
	/// </summary>
	private static bool[] ReadGlyphPresence(byte[] a)
	{
		if (a == null || a.Length < 12)
		{
			return null;
		}
		uint num = ReadUInt32(a, 0);
		if (num != 65536 && num != 1953658213)
		{
			return null;
		}
		int num4 = ReadUInt16(a, 4);
		int num5 = -1;
		int num6 = -1;
		int num7 = -1;
		int num8 = 0;
		for (int i = 0; i < num4; i++)
		{
			int num9 = 12 + i * 16;
			if (num9 + 16 > a.Length)
			{
				return null;
			}
			string tag = new string(new char[4] { (char)a[num9], (char)a[num9 + 1], (char)a[num9 + 2], (char)a[num9 + 3] });
			int num10 = (int)ReadUInt32(a, num9 + 8);
			int num11 = (int)ReadUInt32(a, num9 + 12);
			// ReadUInt32 values above int.MaxValue become negative when cast, so records with
			// negative or out-of-range offsets or lengths are ignored.
			if (num10 >= 0 && num11 >= 0 && num10 + num11 <= a.Length)
			{
				if (tag == StringResolver.Decode(-75516987))
				{
					num5 = num10;
				}
				else if (tag == StringResolver.Decode(-75516978))
				{
					num6 = num10;
				}
				else if (tag == StringResolver.Decode(-75516945))
				{
					num7 = num10;
					num8 = num11;
				}
			}
		}
		if (num5 < 0 || num6 < 0 || num7 < 0 || num5 + 54 > a.Length || num6 + 6 > a.Length)
		{
			return null;
		}
		int num12 = ReadUInt16(a, num6 + 4);
		// The 16-bit flag at offset 50 of the first table selects 4-byte offsets. When it is zero,
		// 2-byte offsets are used and doubled on read. The second table supplies the glyph count
		// at offset 4.
		bool flag = ReadUInt16(a, num5 + 50) != 0;
		int num13 = ((!flag) ? 2 : 4);
		// The offset array must hold count + 1 entries. For example, 3 glyphs with 2-byte entries
		// need 8 bytes.
		if (num12 <= 0 || (num12 + 1) * num13 > num8)
		{
			return null;
		}
		bool[] array = new bool[num12];
		for (int j = 0; j < num12; j++)
		{
			uint num14 = (uint)(flag ? ((int)ReadUInt32(a, num7 + j * 4)) : (ReadUInt16(a, num7 + j * 2) * 2));
			uint num15 = (uint)(flag ? ((int)ReadUInt32(a, num7 + (j + 1) * 4)) : (ReadUInt16(a, num7 + (j + 1) * 2) * 2));
			// A glyph has an outline when the next offset is larger than its own. For example,
			// offsets 0, 0, 20, 20 give [false, true, false].
			array[j] = num15 > num14;
		}
		return array;
	}

	/// <summary>
	/// Big-endian reads. The caller must make sure that c + 1 (or c + 3) is inside the array.
	/// </summary>
	private static int ReadUInt16(byte[] a, int c)
	{
		return (a[c] << 8) | a[c + 1];
	}

	private static uint ReadUInt32(byte[] a, int c)
	{
		return (uint)((a[c] << 24) | (a[c + 1] << 16) | (a[c + 2] << 8) | a[c + 3]);
	}

	/// <summary>
	/// A null input returns null. Without a writer, indirect objects are resolved by the static
	/// PdfWriter.ResolveIndirect instead.
	/// </summary>
	private static PdfObject Resolve(PdfObject a, PdfWriter c)
	{
		if (a == null)
		{
			return null;
		}
		if (c == null)
		{
			return PdfWriter.ResolveIndirect(a);
		}
		return c.WriteObject(a);
	}
}
/// <summary>
/// Holds a RectangleF and exposes only its Y and Height through the overloaded accessors.
/// </summary>
internal sealed class RectangleBox : LineItem
{
	private RectangleF area;

	public RectangleBox(RectangleF bounds)
	{
		area = bounds;
	}

	public float __n1d029dc0e011ffe2c7a18c66()
	{
		return area.Y;
	}

	public void __n1d029dc0e011ffe2c7a18c66(float a)
	{
		area.Y = a;
	}

	public float __ne4f67ee4ef2268bd6b0dcb98()
	{
		return area.Height;
	}

	public void __ne4f67ee4ef2268bd6b0dcb98(float a)
	{
		area.Height = a;
	}

	/// <summary>
	/// Always reports true, and the matching bool setter below ignores its argument.
	/// </summary>
	public bool __n58673745588d28b8bd22115d()
	{
		return true;
	}

	public void __n1d029dc0e011ffe2c7a18c66(bool a)
	{
	}
}
internal sealed class MatrixCommandReader : PathBuilder3
{
	/// <summary>
	/// Consumes operands in groups of six, in the order PopFirstInt yields them, and adds one curve
	/// per group. Leftover operands (count mod 6) are discarded by Clear. For example, 14 operands
	/// give two curves and drop 2.
	/// </summary>
	public override void __n29915722d79cfd2b3bbad4a5(ContentParser2 parser)
	{
		Deque stack = parser.GetOperandStack();
		while (stack.Count() / 6 > 0)
		{
			int x1 = stack.PopFirstInt();
			int y1 = stack.PopFirstInt();
			int x2 = stack.PopFirstInt();
			int y2 = stack.PopFirstInt();
			int x3 = stack.PopFirstInt();
			int y3 = stack.PopFirstInt();
			PathBuilder3.AddCurve(parser, x1, y1, x2, y2, x3, y3);
		}
		stack.Clear();
	}
}
internal sealed class PairedMatrixReader : PathBuilder3
{
	/// <summary>
	/// Expects exactly twelve operands. The stack is cleared before the two curves are added, and
	/// any extra operands are dropped.
	/// </summary>
	public override void __n29915722d79cfd2b3bbad4a5(ContentParser2 parser)
	{
		int x1 = parser.GetOperandStack().PopFirstInt();
		int y1 = parser.GetOperandStack().PopFirstInt();
		int x2 = parser.GetOperandStack().PopFirstInt();
		int y2 = parser.GetOperandStack().PopFirstInt();
		int x3 = parser.GetOperandStack().PopFirstInt();
		int y3 = parser.GetOperandStack().PopFirstInt();
		int x4 = parser.GetOperandStack().PopFirstInt();
		int y4 = parser.GetOperandStack().PopFirstInt();
		int x5 = parser.GetOperandStack().PopFirstInt();
		int y5 = parser.GetOperandStack().PopFirstInt();
		int x6 = parser.GetOperandStack().PopFirstInt();
		int y6 = parser.GetOperandStack().PopFirstInt();
		parser.GetOperandStack().Clear();
		PathBuilder3.AddCurve(parser, x1, y1, x2, y2, x3, y3);
		PathBuilder3.AddCurve(parser, x4, y4, x5, y5, x6, y6);
	}
}
/// <summary>
/// Wraps an existing page dictionary as a page whose content can be reused. Header, footer and side
/// bars are unsupported: the getters return null or hidden, and the setters do nothing.
/// </summary>
internal sealed class PdfPage5 : DocumentPage
{
	private PdfWriter writer;

	private ShapeBounds innerBounds;

	/// <summary>
	/// Number of entries in the page's contents array when it was loaded; GetPageLimit returns it.
	/// </summary>
	private int contentCount;

	/// <summary>
	/// Wrapped, resolved copies of the original content entries. ShouldWrite checks against these.
	/// </summary>
	private ArrayList originalContents = new ArrayList();

	/// <summary>
	/// Margins are synced with the writer on every read and after every write.
	/// </summary>
	public override ComponentBase GetMargins()
	{
		SyncMargins();
		return base.GetMargins();
	}

	public override void SetMargins(ComponentBase margins)
	{
		base.SetMargins(margins);
		SyncMargins();
	}

	public override LayoutItem2 GetHeader()
	{
		return null;
	}

	public override void SetHeader(LayoutItem2 a)
	{
	}

	public override LayoutItem2 GetFooter()
	{
		return null;
	}

	public override void SetFooter(LayoutItem2 a)
	{
	}

	public override LayoutItem2 GetLeftBar()
	{
		return null;
	}

	public override void SetLeftBar(LayoutItem2 a)
	{
	}

	public override LayoutItem2 GetRightBar()
	{
		return null;
	}

	public override void SetRightBar(LayoutItem2 a)
	{
	}

	public override bool IsHeaderHidden()
	{
		return true;
	}

	public override void SetHeaderHidden(bool a)
	{
	}

	public override bool IsFooterHidden()
	{
		return true;
	}

	public override void SetFooterHidden(bool a)
	{
	}

	public override bool IsLeftBarHidden()
	{
		return true;
	}

	public override void SetLeftBarHidden(bool a)
	{
	}

	public override bool IsRightBarHidden()
	{
		return true;
	}

	public override void SetRightBarHidden(bool a)
	{
	}

	public PdfPage5(Document2 document, PdfWriter pdfWriter, NamedObjectTable source)
		: base(document, source)
	{
		// A writer is required because every lookup below resolves through it.
		if (pdfWriter == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		writer = pdfWriter;
		dataSource = pdfWriter.WriteObjectInternal(GetItem(StringResolver.Decode(-75609455)), false);
		LoadMargins();
		PdfObject box = GetItem(StringResolver.Decode(-75623370));
		if (box == null)
		{
			box = FindInherited(StringResolver.Decode(-75623370));
		}
		// Only indirect (RevisionKey) values are resolved here. ReadRectangle then expects a
		// four-element array.
		if (box != null && !(box is PdfArray) && box is RevisionKey)
		{
			box = writer.WriteObjectInternal(box, false);
		}
		bounds = new ShapeBounds(ReadRectangle(box as PdfArray));
		orientation = DetectOrientation();
		SetChildElements(pdfWriter.WriteObjectInternal(GetItem(StringResolver.Decode(-75575491)), false) as PdfArray);
		PdfObject contents = GetItem(StringResolver.Decode(-75671123));
		// Contents are normalized to an array: a single stream is wrapped, so later code can
		// always index items.
		if (contents != null)
		{
			box = writer.WriteObjectInternal(contents, false);
			if (!(box is PdfArray))
			{
				PdfArray wrapper = new PdfArray();
				wrapper.AddItem(new WrappedSource(box));
				box = wrapper;
			}
			SetNamed(StringResolver.Decode(-75671123), box);
			PdfArray items = box as PdfArray;
			for (int i = 0; i < items.Count; i++)
			{
				PdfObject item = items[i];
				PdfObject resolved = writer.WriteObject(item);
				originalContents.Add(new WrappedSource(resolved));
			}
			contentCount = items.Count;
		}
		else
		{
			SetNamed(StringResolver.Decode(-75671123), new PdfArray());
		}
		// The content size defaults to the page size and is replaced by the second box entry when
		// the page or an ancestor has one.
		contentSize = GetSize();
		box = GetItem(StringResolver.Decode(-75623388));
		if (box == null)
		{
			box = FindInherited(StringResolver.Decode(-75623388));
		}
		if (box != null)
		{
			if (box != null && !(box is PdfArray) && box is RevisionKey)
			{
				box = writer.WriteObjectInternal(box, false);
			}
			contentSize = new ShapeBounds(ReadRectangle(box as PdfArray)).GetSize();
		}
	}

	public override ContentBlock CreateContent()
	{
		// The element gets a clone of the margins, so later changes on the element do not touch
		// this page's resources.
		DrawingElement element = new DrawingElement(GetDocument(), GetSize());
		((ILayoutMetrics)element).SetMargins(GetMargins().Clone() as ComponentBase);
		PdfArray children = GetChildCollection();
		MemoryStream memoryStream = new MemoryStream();
		IEnumerator enumerator = children.GetEnumerator();
		try
		{
			while (enumerator.MoveNext())
			{
				PdfObject item = (PdfObject)enumerator.Current;
				BufferedPayload payload = writer.WriteObject(item) as BufferedPayload;
				payload.WriteValues();
				// The string is appended after each stream's bytes, so the streams stay separated
				// when they are joined.
				payload.WriteString(StringResolver.Decode(-75751888));
				byte[] array = payload.ToBytes();
				memoryStream.Write(array, 0, array.Length);
			}
		}
		finally
		{
			IDisposable disposable;
			if ((disposable = enumerator as IDisposable) != null)
			{
				disposable.Dispose();
			}
		}
		byte[] array2 = memoryStream.ToArray();
		element.LoadBytes(array2);
		// The writer and this page attached here are what WalkRoots and later consumers read back
		// from the element.
		element.asde(Guid.NewGuid().ToString());
		element.asde(writer);
		element.asde((NamedObjectTable)this);
		return element;
	}

	public override IGraphicsContext GetRenderer()
	{
		// Registers the page with the writer before any drawing starts.
		writer.AppendToContent(this);
		return base.GetRenderer();
	}

	protected override int GetPageLimit()
	{
		return contentCount;
	}

	protected override ShapeBounds GetInnerBounds()
	{
		// Computed lazily from the same entry the constructor reads for the content size, then
		// cached.
		if (innerBounds == null)
		{
			PdfObject box = GetItem(StringResolver.Decode(-75623388));
			if (box == null)
			{
				box = FindInherited(StringResolver.Decode(-75623388));
			}
			if (box == null)
			{
				innerBounds = new ShapeBounds(bounds.GetBounds());
			}
			else
			{
				box = writer.WriteObject(box);
				innerBounds = new ShapeBounds(ReadRectangle(box as PdfArray));
			}
		}
		return innerBounds;
	}

	protected override void ApplyToElement(PdfObject a, CompressingWriter c)
	{
		if (ShouldWrite(a))
		{
			base.ApplyToElement(a, c);
		}
	}

	protected override void AddPageMarker()
	{
	}

	/// <summary>
	/// Converts [x1 y1 x2 y2] into origin plus size. For example, [10 20 110 220] gives X 10, Y 20,
	/// width 100 and height 200.
	/// </summary>
	private RectangleF ReadRectangle(PdfArray a)
	{
		object value = writer.WriteObject(a[0]);
		double left = ToDouble(value);
		value = writer.WriteObject(a[1]);
		double bottom = ToDouble(value);
		value = writer.WriteObject(a[2]);
		double right = ToDouble(value);
		value = writer.WriteObject(a[3]);
		double top = ToDouble(value);
		return new RectangleF((float)left, (float)bottom, (float)(right - left), (float)(top - bottom));
	}

	private double ToDouble(object a)
	{
		return DrawingHelpers.ObjectToDouble(a);
	}

	private LocalPageOrientation DetectOrientation()
	{
		SizeF size = GetSize();
		// A square page counts as landscape.
		if (size.Height > size.Width)
		{
			return LocalPageOrientation.Portrait;
		}
		return LocalPageOrientation.Landscape;
	}

	/// <summary>
	/// Writes an object when it was not one of the original contents, or when the writer assigned
	/// it a new id during this call. Already-written original streams are therefore not emitted
	/// again.
	/// </summary>
	private bool ShouldWrite(PdfObject a)
	{
		bool result = !originalContents.Contains(a);
		PdfObject target = a;
		if (target is WrappedSource)
		{
			target = ((WrappedSource)target).Inner();
		}
		bool assigned;
		writer.GetOrAssignObjectId(target, out assigned);
		return result | assigned;
	}

	/// <summary>
	/// Follows the parent link upward, starting at the parent rather than this page, and returns
	/// the resolved value from the first ancestor that has the key. It returns null if the chain
	/// ends, an ancestor does not resolve to a dictionary, or an ancestor repeats (checked by
	/// reference).
	/// </summary>
	private PdfObject FindInherited(string a)
	{
		PdfObject result = null;
		bool found = false;
		NamedObjectTable current = this;
		List<NamedObjectTable> visited = new List<NamedObjectTable>();
		visited.Add(current);
		while (!found)
		{
			result = current.GetItem(StringResolver.Decode(-75609455));
			if (result == null)
			{
				break;
			}
			current = writer.WriteObjectInternal(result, false) as NamedObjectTable;
			if (current == null || visited.Exists(v => ReferenceEquals(v, current)))
			{
				return null;
			}
			visited.Add(current);
			if (current.ContainsName(a))
			{
				found = true;
				result = writer.WriteObject(current.GetItem(a));
			}
		}
		return result;
	}

	private void SyncMargins()
	{
		if (writer != null && base.GetMargins() != null)
		{
			base.GetMargins().ApplyToAll(writer);
		}
		// When the entry is indirect or wrapped, the margins object itself is appended. Otherwise
		// the page is appended, because the margins live inside it.
		if (GetItem(StringResolver.Decode(-75517609)) is RevisionKey || GetItem(StringResolver.Decode(-75517609)) is WrappedSource)
		{
			writer.WriteObjectInternal(GetItem(StringResolver.Decode(-75517609)), false);
			writer.AppendToContent((PdfObject)base.GetMargins());
		}
		else
		{
			writer.AppendToContent(this);
		}
	}

	/// <summary>
	/// Uses the page's own entry, then an inherited one, then empty margins. If the entry found was
	/// indirect or wrapped, the object id is copied to the margins and they are stored wrapped, so
	/// they keep being written as the same indirect object.
	/// </summary>
	private void LoadMargins()
	{
		PdfObject entry = GetItem(StringResolver.Decode(-75517609));
		NamedObjectTable table = writer.WriteObjectInternal(entry, false) as NamedObjectTable;
		ComponentBase margins = null;
		if (table != null)
		{
			margins = new ComponentBase(table, writer);
		}
		else
		{
			entry = FindInherited(StringResolver.Decode(-75517609));
			if (entry != null)
			{
				table = writer.WriteObjectInternal(entry, false) as NamedObjectTable;
				margins = new ComponentBase(table, writer);
			}
		}
		if (margins == null)
		{
			margins = new ComponentBase();
		}
		base.SetMargins(margins);
		if (entry is WrappedSource || entry is RevisionKey)
		{
			writer.CopyObjectId((PdfObject)table, (PdfObject)margins);
			this[StringResolver.Decode(-75517609)] = new WrappedSource(margins);
		}
		else
		{
			this[StringResolver.Decode(-75517609)] = margins;
		}
	}
}
