/*
 * Holds a document object's binary content in a memory stream together with an ordered list of
 * codecs, plus a small link-action type that writes its text and kind into its dictionary. On
 * reading, WriteValues undoes each listed filter in turn and ApplyOperation decrypts at most once.
 * On output, WriteTo renders child frames into the buffer, compresses with the codecs last-added
 * first, encrypts unless marked unencrypted, and records the final byte count. It then emits the
 * dictionary followed by the bytes, and finally cuts the buffer back to its earlier length so the
 * object can be written again.
 */
using System;
using System.Collections;
using System.IO;

/// <summary>
/// A URI action whose text is required at construction; WriteTo sets the kind and text entries on
/// the base dictionary before the base class serializes it.
/// </summary>
internal sealed class ContentReference : ActionBase, bmg, ActionReference
{
	private string text;

	/// <summary>
	/// Only stored and returned by its accessors; writing ignores it.
	/// </summary>
	private bool isPresent;

	public ContentReference(string a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75918161));
		}
		this.text = a;
	}

	public string GetText()
	{
		return this.text;
	}

	public void SetText(string a)
	{
		this.text = a;
	}

	public bool GetIsPresent()
	{
		return this.isPresent;
	}

	public void SetIsPresent(bool a)
	{
		this.isPresent = a;
	}

	public override ActionKind GetKind()
	{
		return ActionKind.URI;
	}

	public override void WriteTo(CompressingWriter a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75917539));
		}
		// Entries must be set before base.WriteTo so they are part of the serialized dictionary.
		this.WriteEntries();
		base.WriteTo(a);
	}

	private void WriteEntries()
	{
		this.WriteKindEntry();
		this.WriteTextEntry();
	}

	private void WriteTextEntry()
	{
		ObjectUri key = base.ToKey(StringResolver.Decode(-75563713));
		TextString value = new TextString(this.GetText());
		base.SetKeyed(key, value);
	}

	private void WriteKindEntry()
	{
		// The kind entry is a name built from GetKind, which here is always URI.
		ObjectUri key = base.ToKey(StringResolver.Decode(-75685778));
		ObjectUri value = new ObjectUri(DrawingHelpers.EnumToName(this.GetKind()));
		base.SetKeyed(key, value);
	}
}

/// <summary>
/// A dictionary object carrying a content buffer, the codecs used to compress it on output, and
/// child frames rendered into it at write time.
/// </summary>
[Serializable]
internal class BufferedPayload : NamedObjectTable, PdfOwnedObject, IDisposable, IPdfWriteHook
{
	/// <summary>
	/// CodecBase entries in the order added; EncodeWithCodecs runs them from last to first, and
	/// LoadBytes clears them.
	/// </summary>
	private ArrayList codecs;

	protected MemoryStream buffer;

	/// <summary>
	/// Compression on output needs both this flag and a non-empty codec list. It starts true, is
	/// false for objects built from existing bytes, and is set true again by WriteValues.
	/// </summary>
	private bool encodingEnabled;

	private bool isDisposed;

	/// <summary>
	/// Set on the first ApplyOperation call, even when that call then skips exempt content, so
	/// decryption happens at most once.
	/// </summary>
	private bool isProcessed;

	private bool isUnencrypted;

	/// <summary>
	/// When true, WriteTo keeps a one-element filter array instead of collapsing it to its single
	/// entry.
	/// </summary>
	public bool skipTrailer;

	private ImageFrameCollection children = new ImageFrameCollection();

	public BufferedPayload()
	{
		this.Initialize();
	}

	public BufferedPayload(NamedObjectTable a, byte[] c) : base(a)
	{
		if (c == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.Initialize();
		// Bytes given here count as final, so no codecs run on output until SetTransformed(true)
		// or WriteValues turns encoding back on.
		this.encodingEnabled = false;
		this.buffer.Write(c, 0, c.Length);
	}

	public long GetPosition()
	{
		return this.buffer.Position;
	}

	public void SetPosition(long a)
	{
		if (this.buffer != null && this.buffer.Position != a)
		{
			this.buffer.Position = a;
		}
	}

	public byte[] ToBytes()
	{
		return this.ReadAllBytes();
	}

	/// <summary>
	/// Replaces the content and drops all codecs, since they no longer describe the new bytes; null
	/// leaves the buffer empty.
	/// </summary>
	public void LoadBytes(byte[] a)
	{
		this.codecs.Clear();
		this.buffer.SetLength(0L);
		this.buffer.Position = 0L;
		if (a != null)
		{
			this.WriteBytes(a);
		}
	}

	public long GetLength()
	{
		return this.buffer.Length;
	}

	protected CodecBase[] GetItems()
	{
		return (CodecBase[])this.codecs.ToArray(typeof(CodecBase));
	}

	internal virtual bool HasTransforms()
	{
		if (this.codecs.Count == 0)
		{
			return false;
		}
		return this.encodingEnabled;
	}

	internal virtual void SetTransformed(bool a)
	{
		if (this.encodingEnabled != a)
		{
			this.encodingEnabled = a;
		}
	}

	internal ImageFrameCollection GetChildren()
	{
		return this.children;
	}

	public bool IsDisposed()
	{
		return this.isDisposed;
	}

	public bool IsProcessed()
	{
		return this.isProcessed;
	}

	public override void Dispose()
	{
		if (!this.isDisposed)
		{
			base.Dispose();
			if (this.codecs != null)
			{
				this.codecs.Clear();
				this.codecs = null;
			}
			if (this.buffer != null)
			{
				this.buffer.Close();
				this.buffer = null;
			}
			this.isDisposed = true;
		}
	}

	/// <summary>
	/// Text with any non-ASCII character goes through GetBigEndianBytes with true; otherwise it is
	/// one ASCII byte per character, so "abc" returns 3.
	/// </summary>
	public long WriteString(string a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		byte[] array;
		if (DrawingHelpers.HasNonAsciiChars(a))
		{
			array = DrawingHelpers.GetBigEndianBytes(a, true);
		}
		else
		{
			array = System.Text.Encoding.ASCII.GetBytes(a);
		}
		this.buffer.Write(array, 0, array.Length);
		return (long)array.Length;
	}

	public long WriteBytes(byte[] a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.buffer.Write(a, 0, a.Length);
		return (long)a.Length;
	}

	public long WriteLong(long a)
	{
		return this.WriteString(a.ToString());
	}

	public long WriteFloat(float a)
	{
		return this.WriteString(DrawingHelpers.FloatToInvariantString(a));
	}

	public void AddItem(CodecBase a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.codecs.Add(a);
	}

	public void RemoveItem(CodecBase a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.codecs.Remove(a);
	}

	/// <summary>
	/// Decodes the content in place using the entry read as filter, which is either one name or an
	/// array applied in array order. Each step feeds the previous output through LoadBytes.
	/// Afterwards the entry is removed and encoding is re-enabled, so a later write compresses with
	/// any codecs added since.
	/// </summary>
	public void WriteValues()
	{
		PdfObject filter = this.GetItem(StringResolver.Decode(-75501114));
		if (filter is WrappedSource)
		{
			filter = (filter as WrappedSource).Inner();
		}
		if (filter != null)
		{
			if (filter is ObjectUri)
			{
				ObjectUri name = filter as ObjectUri;
				this.LoadBytes(this.DecodeFilter(this.ToBytes(), name.GetPath(), 0));
			}
			else if (filter is PdfArray)
			{
				int position = 0;
				foreach (object obj in filter as PdfArray)
				{
					string text = ((PdfObject)obj as ObjectUri).GetPath();
					if (text == null)
					{
						throw new Exception(StringResolver.Decode(-75892597));
					}
					this.LoadBytes(this.DecodeFilter(this.ToBytes(), text, position++));
				}
			}
			else
			{
				throw new Exception(StringResolver.Decode(-75898382));
			}
		}
		this.RemoveNamed(StringResolver.Decode(-75501114));
		this.encodingEnabled = true;
	}

	/// <summary>
	/// c is passed to DecryptBlock with the content. Exempt content is skipped unless the legacy
	/// flag is set, but it is still marked processed.
	/// </summary>
	public void ApplyOperation(EncryptedSettings a, long c)
	{
		if (a != null && !this.isProcessed)
		{
			this.isProcessed = true;
			if (!a.GetLegacyFlag() && this.IsEncryptionExempt())
			{
				return;
			}
			this.LoadBytes(a.DecryptBlock(c, this.ToBytes(), false));
		}
	}

	public void MarkProcessed()
	{
		this.isProcessed = true;
	}

	public void MarkUnencrypted()
	{
		this.isUnencrypted = true;
	}

	public override void WriteTo(CompressingWriter a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901133));
		}
		// When the document's compression level is nonzero, this puts the writer's zlib codec into
		// the list before EncodeWithCodecs reads it.
		this.EnsureDefaultCodec(a);
		long position = this.buffer.Length;
		long length = this.buffer.Length;
		// Children are rendered through a second writer over this buffer that shares the caller's
		// document.
		CompressingWriter writer = new CompressingWriter(this.buffer);
		writer.SetCurrentSink(a.GetCurrentSink());
		for (int i = 0; i < this.GetChildren().Count; i++)
		{
			this.GetChildren()[i].WriteTo(writer);
		}
		// For a registered document the children are cleared once rendered, so only this write
		// renders them.
		if (a.GetCurrentSink().GetIsRegistered())
		{
			this.GetChildren().RemoveAllItems();
		}
		writer.Flush();
		byte[] array = writer.ToByteArray();
		// Compression comes before encryption, so the length stored below is that of the final
		// bytes.
		array = this.EncodeWithCodecs(array);
		if (!this.isUnencrypted)
		{
			array = this.ApplyOperationResult(array, a);
		}
		this.SetNamed(StringResolver.Decode(-75624396), new FixedValue((long)array.Length));
		if (!this.skipTrailer)
		{
			this.CollapseSingleFilter();
		}
		// The dictionary, including the length and filter entries set above, is written before the
		// content bytes and the fixed strings around them.
		base.WriteTo(a);
		a.WriteString(StringResolver.Decode(-75618527));
		a.WriteString(StringResolver.Decode(-75751888));
		a.WriteBytes(array);
		a.WriteString(StringResolver.Decode(-75751888));
		a.WriteString(StringResolver.Decode(-75572208));
		a.WriteString(StringResolver.Decode(-75751888));
		writer.Dispose();
		// Cuts the buffer back to its length from before WriteTo, dropping the child output
		// appended during this write.
		this.buffer.Position = position;
		this.buffer.SetLength(length);
	}

	/// <summary>
	/// Empties the content and codec list but keeps both objects for reuse, unlike Dispose, which
	/// closes and nulls them.
	/// </summary>
	public override void Release()
	{
		base.Release();
		if (this.buffer != null)
		{
			if (this.buffer.Length > 0L)
			{
				this.buffer.SetLength(0L);
				this.buffer.Position = 0L;
			}
		}
		if (this.codecs != null)
		{
			this.codecs.Clear();
		}
	}

	internal void SetBuffer(MemoryStream a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.buffer = a;
	}

	internal void SetText(string a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.buffer.SetLength(0L);
		this.WriteString(a);
	}

	internal void SetBytes(byte[] a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.buffer.SetLength(0L);
		this.WriteBytes(a);
	}

	/// <summary>
	/// Empty input returns unchanged before any name check, so even an unknown name does not throw
	/// for it. One name is accepted only when IsIdentityCrypt allows it; every other name goes
	/// through CreateCodec, which throws on names it does not know, and then through
	/// ApplyPredictor with d, the filter's position in the filter entry.
	/// </summary>
	private byte[] DecodeFilter(byte[] a, string c, int d)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (c == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (a.Length == 0)
		{
			return a;
		}
		if (c == StringResolver.Decode(-75582396))
		{
			if (this.IsIdentityCrypt())
			{
				return a;
			}
			throw new Exception(StringResolver.Decode(-75898456));
		}
		else
		{
			CodecBase codec = this.CreateCodec(c);
			return this.ApplyPredictor(codec.DecompressBytes(a), c, d);
		}
	}

	/// <summary>
	/// True when the parameters entry is missing, is neither a table nor an array, or is a table
	/// without the name entry. A table that has the name entry must match one value. An array is
	/// true only if some table element has that value, so an empty array gives false.
	/// </summary>
	private bool IsIdentityCrypt()
	{
		PdfObject parms = this.GetItem(StringResolver.Decode(-75600998));
		if (parms is WrappedSource)
		{
			parms = (parms as WrappedSource).Inner();
		}
		if (parms == null)
		{
			return true;
		}
		NamedObjectTable table = parms as NamedObjectTable;
		if (table != null)
		{
			ObjectUri name = table.GetItem(StringResolver.Decode(-75528125)) as ObjectUri;
			if (name != (ObjectUri)null)
			{
				return name.GetPath() == StringResolver.Decode(-75517994);
			}
			return true;
		}
		PdfArray array = parms as PdfArray;
		if (array == null)
		{
			return true;
		}
		foreach (object obj in array)
		{
			PdfObject entry = (PdfObject)obj;
			if (entry is WrappedSource)
			{
				entry = (entry as WrappedSource).Inner();
			}
			NamedObjectTable entryTable = entry as NamedObjectTable;
			if (entryTable != null)
			{
				ObjectUri entryName = entryTable.GetItem(StringResolver.Decode(-75528125)) as ObjectUri;
				if (entryName != (ObjectUri)null && entryName.GetPath() == StringResolver.Decode(-75517994))
				{
					return true;
				}
			}
		}
		return false;
	}

	/// <summary>
	/// Only two names map to codecs, and each call creates a new FlateCompressor or LzwCodec.
	/// </summary>
	private CodecBase CreateCodec(string a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (a == StringResolver.Decode(-75501101))
		{
			return new FlateCompressor();
		}
		if (a == StringResolver.Decode(-75573535))
		{
			return new LzwCodec();
		}
		throw new Exception(StringResolver.Decode(-75898527) + a);
	}

	/// <summary>
	/// Runs only for the name that CreateCodec maps to FlateCompressor, and only when the
	/// parameters entry is present and is a table, or is an array whose element at the filter's
	/// position d is a table; references are followed. A missing predictor or 1 returns the bytes
	/// unchanged, and 2 throws. Values 3 through 15 pass colors times columns to PngRowFilters.qiw,
	/// so 3 colors and 100 columns give 300. Any other value throws.
	/// </summary>
	private byte[] ApplyPredictor(byte[] a, string c, int d)
	{
		if (c != StringResolver.Decode(-75501101))
		{
			return a;
		}
		PdfObject entry = PdfWriter.ResolveIndirect(this.GetItem(StringResolver.Decode(-75600998)));
		if (entry is PdfArray)
		{
			entry = PdfWriter.ResolveIndirect((entry as PdfArray)[d]) as NamedObjectTable;
		}
		if (entry == null)
		{
			return a;
		}
		NamedObjectTable parms = entry as NamedObjectTable;
		if (parms == null)
		{
			throw new Exception(StringResolver.Decode(-75892597));
		}
		int predictor = 1;
		entry = parms.GetItem(StringResolver.Decode(-75502442));
		if (entry != null)
		{
			predictor = (int)((entry as FixedValue).Value());
		}
		if (predictor == 1)
		{
			return a;
		}
		if (predictor == 2)
		{
			throw new Exception(StringResolver.Decode(-75898600));
		}
		if (predictor < 16 && predictor > 2)
		{
			int colors = 1;
			int columns = 1;
			entry = parms.GetItem(StringResolver.Decode(-75601709));
			if (entry != null)
			{
				colors = (int)((entry as FixedValue).Value());
			}
			entry = parms.GetItem(StringResolver.Decode(-75601060));
			if (entry != null)
			{
				columns = (int)((entry as FixedValue).Value());
			}
			entry = parms.GetItem(StringResolver.Decode(-75600925));
			if (entry != null)
			{
				(entry as FixedValue).Value();
			}
			return PngRowFilters.qiw(a, colors * columns);
		}
		throw new Exception(StringResolver.Decode(-75898586) + predictor.ToString());
	}

	/// <summary>
	/// A filter array with exactly one entry is replaced by that entry; longer arrays and single
	/// names stay as they are.
	/// </summary>
	private void CollapseSingleFilter()
	{
		PdfArray filters = this.GetItem(StringResolver.Decode(-75501114)) as PdfArray;
		if (filters != null && filters.Count == 1)
		{
			base[StringResolver.Decode(-75501114)] = filters[0];
		}
	}

	private void Initialize()
	{
		this.buffer = new MemoryStream();
		this.codecs = new ArrayList();
		this.encodingEnabled = true;
	}

	private byte[] ReadAllBytes()
	{
		return this.buffer.ToArray();
	}

	/// <summary>
	/// Walks the codecs from last added to first, skipping nulls and codecs whose CompressionFormat
	/// is 0. Each remaining codec compresses the previous output, and its filter name is put in
	/// front of those recorded so far, so codecs [A, B] compress with B, then A, and record [A, B],
	/// the order in which a reader decodes them. If every codec is skipped, an empty array is still
	/// stored.
	/// </summary>
	private byte[] EncodeWithCodecs(byte[] a)
	{
		byte[] array = a;
		if (this.HasTransforms())
		{
			PdfArray filters = new PdfArray();
			for (int i = this.GetItems().Length - 1; i >= 0; i--)
			{
				CodecBase codec = this.GetItems()[i];
				if (codec != null && codec.CompressionFormat() != 0)
				{
					filters.InsertItem(0, this.ToKey(codec.FilterName()));
					array = codec.CompressBytes(array);
				}
			}
			this.SetNamed(StringResolver.Decode(-75501114), filters);
		}
		return array;
	}

	/// <summary>
	/// Encrypts only when the document's form source has an editor, and then skips exempt content
	/// unless the editor's legacy flag is set; the first argument comes from the tagged structure's
	/// ahvr.
	/// </summary>
	internal byte[] ApplyOperationResult(byte[] a, CompressingWriter c)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (c == null)
		{
			throw new Exception(StringResolver.Decode(-75901133));
		}
		Document2 document = c.GetCurrentSink();
		ContentSource source = document.GetAcroForm() as ContentSource;
		if (source.HasEditor())
		{
			if (source.GetEditor().GetLegacyFlag() || !this.IsEncryptionExempt())
			{
				a = source.GetEditor().EncryptBlock(document.GetTaggedStructure().ahvr(), a, false);
			}
		}
		return a;
	}

	/// <summary>
	/// True only when the entry read as type is a name equal to one fixed value; a missing entry or
	/// one that is not a name counts as not exempt.
	/// </summary>
	private bool IsEncryptionExempt()
	{
		ObjectUri type = this.GetItem(StringResolver.Decode(-75527449)) as ObjectUri;
		if (type != (ObjectUri)null)
		{
			return type.GetPath() == StringResolver.Decode(-75624401);
		}
		return false;
	}

	internal byte[] PassThrough(byte[] a, Document2 c)
	{
		return null;
	}

	/// <summary>
	/// Level 0 leaves the codecs untouched. Otherwise the writer's zlib codec is added once, and if
	/// it is a FlateCompressor its level is set to the document's level on every call.
	/// </summary>
	private void EnsureDefaultCodec(CompressingWriter a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901133));
		}
		Document2 document = a.GetCurrentSink();
		if (document.GetCompressionLevel() != 0)
		{
			CodecBase codec = a[CompressionFormat.Zlib];
			if (!this.codecs.Contains(codec))
			{
				this.codecs.Add(codec);
			}
			FlateCompressor flate = codec as FlateCompressor;
			if (flate != null)
			{
				flate.SetCompressionLevel(document.GetCompressionLevel());
			}
		}
	}
}
