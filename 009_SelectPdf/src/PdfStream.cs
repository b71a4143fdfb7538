/*
 * A stream object: a dictionary (inherited from PropertyBag3) plus a byte buffer kept in
 * contentStream. Bytes come in through the constructor or the Write methods. WriteFilterEntry
 * undoes the filters named in the dictionary and drops that entry. Apply writes the dictionary and
 * the bytes, compressing a copy first when the content is marked modified. Write2 transforms the
 * buffer with a security handler once, guarded by closed.
 */
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;

internal sealed class PdfStream : PropertyBag3, IFlagSource
{
	private byte[] data;

	private ElementProperties decodeParms;

	/// <summary>
	/// Written by Apply as a number even when left at its default 0.
	/// </summary>
	private int predictor;

	/// <summary>
	/// When set, Apply stores it in a separate PdfStream2 linked by reference.
	/// </summary>
	private string fileName;

	/// <summary>
	/// Each item is written by Apply as a reference inside an array, only when the list is
	/// non-empty.
	/// </summary>
	private ItemList filterChain;

	/// <summary>
	/// Holds the stored bytes. They stay unencoded in memory, because compression in Apply works on
	/// a copy.
	/// </summary>
	private MemoryStream contentStream;

	private bool transformDisabled;

	/// <summary>
	/// Set by the first Write2 with a handler, so the security transform runs at most once.
	/// </summary>
	private bool closed;

	/// <summary>
	/// True means Apply compresses the content and records a filter. The byte-array constructor
	/// clears it, so bytes given there are written as they are.
	/// </summary>
	private bool modified;

	internal PdfStream()
	{
		this.contentStream = new MemoryStream(100);
		this.modified = true;
		this.filterChain = new ItemList();
	}

	internal PdfStream(PropertyBag3 a, byte[] c) : base(a)
	{
		// WriteRawBytes does not touch modified; it is cleared only after the bytes are in place.
		this.contentStream = new MemoryStream((int)c.Length);
		this.WriteRawBytes(c);
		this.modified = false;
	}

	public ElementProperties DecodeParms()
	{
		return this.decodeParms;
	}

	public void DecodeParms(ElementProperties a)
	{
		this.decodeParms = a;
	}

	public byte[] Data()
	{
		return this.data;
	}

	public void Data(byte[] a)
	{
		this.data = a;
	}

	public int Predictor()
	{
		return this.predictor;
	}

	public void Predictor(int a)
	{
		this.predictor = a;
	}

	public string FileName()
	{
		return this.fileName;
	}

	public void FileName(string a)
	{
		this.fileName = a;
	}

	public ItemList FilterChain()
	{
		return this.filterChain;
	}

	internal MemoryStream GetContentStream()
	{
		return this.contentStream;
	}

	internal byte[] ToByteArray()
	{
		return this.contentStream.ToArray();
	}

	/// <summary>
	/// Replaces the buffer. The position ends after the data, so a later WriteBytes appends.
	/// </summary>
	internal void WriteRawBytes(byte[] a)
	{
		this.contentStream.SetLength((long)0);
		this.contentStream.Write(a, 0, (int)a.Length);
		this.MarkDirty();
	}

	internal bool IsModified()
	{
		return this.modified;
	}

	internal void SetModified(bool a)
	{
		this.modified = a;
		this.MarkDirty();
	}

	public static byte[] ReadAllBytes(Stream a)
	{
		if (a == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75581193));
		}
		return PdfStream.ReadStreamBytes(a, false);
	}

	/// <summary>
	/// With c true, reads the whole stream. Otherwise it reads up to the current position, or the
	/// whole stream when the position is 0. Example: length 100 at position 40 with c false gives
	/// 40 bytes. The original position is restored afterwards.
	/// </summary>
	public static byte[] ReadStreamBytes(Stream a, bool c)
	{
		if (a == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75581310));
		}
		long position = a.Position;
		long num = (a.Position != (long)0 ? a.Position : a.Length);
		long length = (c ? a.Length : num);
		byte[] numArray = new byte[length];
		a.Position = 0L;
		a.Read(numArray, 0, (int)length);
		a.Position = position;
		return numArray;
	}

	/// <summary>
	/// Re-encodes UTF-16 bytes from little-endian to big-endian order.
	/// </summary>
	public static byte[] ReadUnicodeBytes(Stream a)
	{
		byte[] bytes = PdfStream.ReadAllBytes(a);
		return Encoding.Convert(Encoding.Unicode, Encoding.BigEndianUnicode, bytes);
	}

	internal void WriteChar(char a)
	{
		this.WriteString(a.ToString());
	}

	/// <summary>
	/// An empty string is rejected; a non-empty one is appended as UTF-8.
	/// </summary>
	internal void WriteString(string a)
	{
		if (a == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75581287));
		}
		if (a.Length > 0)
		{
			byte[] utf8Bytes = Encoding.UTF8.GetBytes(a);
			this.WriteBytes(utf8Bytes);
			return;
		}
		throw new ArgumentException(StringResolver.Decode(-75581292), StringResolver.Decode(-75581365));
	}

	/// <summary>
	/// Appends at the current position; an empty array throws.
	/// </summary>
	internal void WriteBytes(byte[] a)
	{
		if (a == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75581370));
		}
		if ((int)a.Length == 0)
		{
			throw new ArgumentException(StringResolver.Decode(-75581347), StringResolver.Decode(-75581325));
		}
		this.contentStream.Write(a, 0, (int)a.Length);
		this.MarkDirty();
	}

	internal void DisableTransform()
	{
		this.transformDisabled = true;
	}

	/// <summary>
	/// A single filter name decodes once. An array decodes in array order, each pass feeding the
	/// next. A missing entry only removes the key, and any other type throws. Afterwards the
	/// content counts as modified, so Apply compresses it again.
	/// </summary>
	internal void WriteFilterEntry()
	{
		PdfObject2 item = this.GetValue(StringResolver.Decode(-75501114));
		if (item is ValueReference)
		{
			item = (item as ValueReference).GetValue();
		}
		if (item != null)
		{
			if (item is PdfName)
			{
				this.WriteRawBytes(this.DecodeWithFilter(this.ToByteArray(), ((PdfName)item).GetName(), 0));
			}
			else if (item is ObjectArray2)
			{
				string str = null;
				int position = 0;
				foreach (object obj in ((ObjectArray2)item))
				{
					str = ((PdfName)((PdfObject2)obj)).GetName();
					if (str == null)
					{
						throw new LayoutException(StringResolver.Decode(-75618656));
					}
					this.WriteRawBytes(this.DecodeWithFilter(this.ToByteArray(), str, position++));
				}
			}
			else
			{
				throw new LayoutException(StringResolver.Decode(-75581426));
			}
		}
		this.Remove(StringResolver.Decode(-75501114));
		this.modified = true;
	}

	/// <summary>
	/// Empties the buffer and drops the filter entry. Marking it modified lets Apply compress
	/// whatever is written next.
	/// </summary>
	internal void ResetContent()
	{
		this.GetContentStream().SetLength((long)0);
		this.GetContentStream().Position = (long)0;
		this.Remove(StringResolver.Decode(-75501114));
		this.modified = true;
		this.MarkDirty();
	}

	/// <summary>
	/// Compresses first, so the filter and length entries written below match the bytes actually
	/// emitted. The dictionary is written through ApplyRequest before the labels and the bytes.
	/// Empty content writes no byte block.
	/// </summary>
	public override void Apply(IValueAccessor a)
	{
		int num = 0;
		ContextEventArgs2 changingArgs = new ContextEventArgs2(a);
		this.OnChanging(changingArgs);
		byte[] content = this.CompressContent(a);
		base[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75519481));
		base[StringResolver.Decode(-75527467)] = new PdfName(StringResolver.Decode(-75575166));
		if (this.decodeParms != null)
		{
			base[StringResolver.Decode(-75594932)] = new ValueReference((ISource)this.decodeParms);
		}
		base[StringResolver.Decode(-75564225)] = new NumericValue(this.predictor);
		if (this.filterChain != null && this.filterChain.Count > 0)
		{
			ObjectArray2 references = new ObjectArray2();
			for (num = 0; num < this.filterChain.Count; num++)
			{
				references.Insert(num, new ValueReference((ISource)this.filterChain[num]));
			}
			base[StringResolver.Decode(-75580992)] = new ObjectArray2(references);
		}
		if (this.fileName != null)
		{
			PdfStream2 fileStream = new PdfStream2();
			fileStream.AppendString(this.fileName);
			base[StringResolver.Decode(-75580967)] = new ValueReference((PdfObject2)fileStream);
		}
		// The length is that of the possibly compressed copy, not of contentStream.
		base[StringResolver.Decode(-75624396)] = new NumericValue((int)content.Length);
		this.ApplyRequest(a, false);
		a.SetLabel(StringResolver.Decode(-75618527));
		a.SetLabel(StringResolver.Decode(-75751888));
		if ((int)content.Length != 0)
		{
			a.SetBytes(content);
			a.SetLabel(StringResolver.Decode(-75751888));
		}
		a.SetLabel(StringResolver.Decode(-75572208));
		a.SetLabel(StringResolver.Decode(-75751888));
		ContextEventArgs2 changedArgs = new ContextEventArgs2(a);
		this.OnChanged(changedArgs);
		// The filter added by CompressContent describes only the written copy. It is removed again
		// because the buffer in memory stays uncompressed.
		if (this.modified)
		{
			this.Remove(StringResolver.Decode(-75501114));
		}
	}

	[SpecialName]
	public bool IsOpen()
	{
		throw new Exception(StringResolver.Decode(-75758606));
	}

	[SpecialName]
	public bool IsClosed()
	{
		return this.closed;
	}

	/// <summary>
	/// Does nothing without a handler or after the first transform. closed is set before the buffer
	/// is replaced.
	/// </summary>
	public void Write2(StandardSecurityHandler a, long c)
	{
		if (a != null && !this.closed)
		{
			this.closed = true;
			this.WriteRawBytes(a.TransformObjectData(c, this.ToByteArray(), false));
		}
	}

	/// <summary>
	/// Empty input is returned without building a filter, so even an unknown name does not throw
	/// for empty data. d is the filter's position in the filter entry.
	/// </summary>
	private byte[] DecodeWithFilter(byte[] a, string c, int d)
	{
		if (a == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75580947));
		}
		if (c == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75580936));
		}
		if ((int)a.Length != 0)
		{
			return this.ApplyPredictor(this.CreateFilter(c).Decode(a), c, d);
		}
		return a;
	}

	/// <summary>
	/// Only two names are recognised; any other throws with the name in the message.
	/// </summary>
	private IBlobStore CreateFilter(string a)
	{
		if (a == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75580937));
		}
		if (a == StringResolver.Decode(-75501101))
		{
			return new FlateCodec();
		}
		if (a == StringResolver.Decode(-75573535))
		{
			return new LzwCodec2();
		}
		throw new LayoutException(StringResolver.Decode(-75581054) + a + StringResolver.Decode(-75727644));
	}

	/// <summary>
	/// Only the first codec's name reads predictor parameters; every other filter returns its input
	/// unchanged. A missing parameter entry also leaves the data unchanged, and a non-dictionary
	/// one throws; a reference is followed, and an array gives its element at the filter's
	/// position d, used only when it is a dictionary. A value of 1 passes through, and 2 throws.
	/// Values 3 to 15 use PngFilter.acip with the product of two optional numbers, each defaulting
	/// to 1, so 3 and 8 give 24. Any other value throws with the value in the message.
	/// </summary>
	private byte[] ApplyPredictor(byte[] a, string c, int d)
	{
		PropertyBag3 parameters;
		if (c == StringResolver.Decode(-75501101))
		{
			PdfObject2 value = DocumentWriter2.UnwrapIndirect(this.GetValue(StringResolver.Decode(-75600998)));
			if (value is ObjectArray2)
			{
				value = DocumentWriter2.UnwrapIndirect(((ObjectArray2)value)[d]) as PropertyBag3;
			}
			if (value == null)
			{
				return a;
			}
			parameters = value as PropertyBag3;
			if (parameters == null)
			{
				throw new LayoutException(StringResolver.Decode(-75618656));
			}
			int num = 1;
			value = parameters.GetValue(StringResolver.Decode(-75502442));
			if (value != null)
			{
				num = (value as NumericValue).IntValue();
			}
			if (num == 1)
			{
				return a;
			}
			if (num == 2)
			{
				throw new LayoutException(StringResolver.Decode(-75581120));
			}
			if (num < 16 && num > 2)
			{
				int num1 = 1;
				int num2 = 1;
				value = parameters.GetValue(StringResolver.Decode(-75601709));
				if (value != null)
				{
					num1 = (value as NumericValue).IntValue();
				}
				value = parameters.GetValue(StringResolver.Decode(-75601060));
				if (value != null)
				{
					num2 = (value as NumericValue).IntValue();
				}
				value = parameters.GetValue(StringResolver.Decode(-75600925));
				if (value != null)
				{
					(value as NumericValue).IntValue();
				}
				return PngFilter.acip(a, num1 * num2);
			}
			throw new LayoutException(StringResolver.Decode(-75581083) + num.ToString());
		}
		return a;
	}

	/// <summary>
	/// Compresses only when the payload's mode is not BestSpeed and the content is modified. With
	/// BestSpeed the raw bytes are returned and the filter entry is left untouched.
	/// </summary>
	private byte[] CompressContent(IValueAccessor a)
	{
		CompressionLevel2 level = a.GetPayload().GetRecalcMode();
		bool compress = !(level == CompressionLevel2.BestSpeed);
		byte[] numArray = this.ToByteArray();
		if (compress && this.modified)
		{
			byte[] numArray1 = numArray;
			numArray = (new FlateCodec(level)).Encode(numArray1);
			this.AddFilter(StringResolver.Decode(-75501101));
		}
		return numArray;
	}

	/// <summary>
	/// Inserts the new name at the front, so it is the first filter undone when reading. A single
	/// existing name is first turned into an array holding it. With no entry at all, the name is
	/// stored alone. A referenced array is changed in place.
	/// </summary>
	private void AddFilter(string a)
	{
		PdfObject2 item = this.GetValue(StringResolver.Decode(-75501114));
		if (item is ValueReference)
		{
			item = ((ValueReference)item).GetValue();
		}
		ObjectArray2 filters = item as ObjectArray2;
		PdfName existing = item as PdfName;
		if (existing != null)
		{
			filters = new ObjectArray2();
			filters.Insert(0, existing);
			base[StringResolver.Decode(-75501114)] = filters;
		}
		PdfName name = new PdfName(a);
		if (filters == null)
		{
			base[StringResolver.Decode(-75501114)] = name;
			return;
		}
		filters.Insert(0, name);
	}
}
