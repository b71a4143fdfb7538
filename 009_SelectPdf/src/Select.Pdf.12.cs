/*
 * Supplies internal building blocks for PDF output: a resolver that turns the current page into
 * formatted page-number text, readers for font table records and a character-map directory, an
 * attachment type that mirrors its properties into dictionary entries, a triple DES block cipher,
 * a URL downloader, a hex-dump decoder and a big-endian binary reader. The types share no state
 * with one another. Each table record is filled once, by ReadFrom or ReadElements, and is then
 * queried or written. The attachment writes its entries as its setters run and fills its file-name
 * entries only when OnInitialize runs.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;

/// <summary>
/// Produces the 1-based position of the canvas's current target as text, formatted in the numbering
/// mode given by GetMode.
/// </summary>
internal class ChildIndexResolver : NumericModeBase
{
	/// <summary>
	/// Returns null when the target is neither a PdfPage4 nor a PageElement.
	/// </summary>
	protected internal override string GetText(PageCanvas canvas)
	{
		string text = null;
		if ((object)canvas.GetCurrentTarget() is PdfPage4)
		{
			PdfPage4 page = ReferenceResolver.GetJv(canvas);
			PdfDocument3 document = (object)page.GetDocument().Owner as PdfDocument3;
			if (document != null)
			{
				// Pages are scanned up to GetRootDepth, comparing document nodes rather than page
				// objects.
				int count = document.GetPages().GetRootDepth();
				for (int index = 0; index < count; index++)
				{
					// The loop never breaks, so if several pages share the node the last match
					// wins; with no match the text stays null. A match at index 2 gives "3",
					// unformatted.
					if ((object)document.GetPages()[index] is PdfPage4 && ((object)document.GetPages()[index] as PdfPage4).GetDocumentNode().Equals((object)canvas.GetCurrentTarget().GetDocumentNode()))
					{
						text = (index + 1).ToString();
					}
				}
			}
			else
			{
				// Without a PdfDocument3 owner the index comes from the catalog page list and is
				// formatted in the current mode.
				text = FormatIndex(page);
			}
		}
		else if ((object)canvas.GetCurrentTarget() is PageElement)
		{
			PageElement element = ReferenceResolver.GetCff(canvas);
			text = FormatIndex(element);
		}
		return text;
	}

	protected string FormatIndex(PdfPage4 page)
	{
		ItemCollection14 pages = page.GetDocument().GetRoot().GetCatalog().GetPageList();
		// IndexOf is zero-based, so the first page becomes 1.
		int number = pages.IndexOf(page) + 1;
		return NumberingFormatter.FormatNumber(number, GetMode());
	}

	protected string FormatIndex(PageElement element)
	{
		// Assumes the element's host is a PdfDocument3; the element is looked up in that
		// document's page list.
		ItemCollection items = ((object)element.GetHost() as PdfDocument3).GetPages();
		int number = items.IndexOf((DocumentCanvas)element) + 1;
		return NumberingFormatter.FormatNumber(number, GetMode());
	}
}

/// <summary>
/// Keeps a name and mirrors it into the observers' dictionary.
/// </summary>
internal sealed class NamedObject : NodeBase
{
	private string name = string.Empty;

	public NamedObject()
	{
	}

	public NamedObject(string name)
	{
		SetName(name);
	}

	public string GetName()
	{
		return name;
	}

	/// <summary>
	/// Null is rejected. The observers are written only when the value actually changes, so setting
	/// the same name twice writes once.
	/// </summary>
	public void SetName(string value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75564352));
		}
		if (name != value)
		{
			name = value;
			GetObservers().SetText(StringResolver.Decode(-75563713), name);
		}
	}

	protected override void Initialize()
	{
		base.Initialize();
		// Initialization stores a fixed PdfName entry, built from the same key that SetName writes
		// under.
		GetObservers().SetEntry(StringResolver.Decode(-75685778), (PdfObject2)new PdfName(StringResolver.Decode(-75563713)));
	}
}

/// <summary>
/// Holds four values from a binary table record: a minimum, a maximum, a step and a flags word.
/// </summary>
internal sealed class MetricsRecord : NativeHandleBase
{
	private short minValue;

	private short maxValue;

	private short stepValue;

	private ushort flags;

	internal override uint GetHandle()
	{
		return KeyTable.HashKey008;
	}

	public short GetMinValue()
	{
		return minValue;
	}

	private void SetMinValue(short value)
	{
		minValue = value;
	}

	public short GetMaxValue()
	{
		return maxValue;
	}

	private void SetMaxValue(short value)
	{
		maxValue = value;
	}

	public short GetStepValue()
	{
		return stepValue;
	}

	private void SetStepValue(short value)
	{
		stepValue = value;
	}

	public ushort GetFlags()
	{
		return flags;
	}

	private void SetFlags(ushort value)
	{
		flags = value;
	}

	/// <summary>
	/// Reads the full record layout: a Fixed32 header is skipped, three shorts are kept, then one
	/// ushort and eleven shorts are read and discarded before the trailing flags. The reader must
	/// be positioned at the record start.
	/// </summary>
	public override void ReadFrom(BinaryPacketReader reader)
	{
		reader.ReadFixed32();
		SetMinValue(reader.ReadInt16());
		SetMaxValue(reader.ReadInt16());
		SetStepValue(reader.ReadInt16());
		reader.ReadUInt16();
		reader.ReadInt16();
		reader.ReadInt16();
		reader.ReadInt16();
		reader.ReadInt16();
		reader.ReadInt16();
		reader.ReadInt16();
		reader.ReadInt16();
		reader.ReadInt16();
		reader.ReadInt16();
		reader.ReadInt16();
		reader.ReadInt16();
		SetFlags(reader.ReadUInt16());
	}

	/// <summary>
	/// Writes only the four kept values, in the same order ReadElements reads them, so the two
	/// round-trip; the output is not the layout ReadFrom parses.
	/// </summary>
	internal override void WriteTo(BinarySerializer writer)
	{
		writer.WriteInt16(GetMinValue());
		writer.WriteInt16(GetMaxValue());
		writer.WriteInt16(GetStepValue());
		writer.WriteUInt16(GetFlags());
	}

	internal override void ReadElements(BinaryPacketReader reader)
	{
		SetMinValue(reader.ReadInt16());
		SetMaxValue(reader.ReadInt16());
		SetStepValue(reader.ReadInt16());
		SetFlags(reader.ReadUInt16());
	}
}

/// <summary>
/// Describes a file attached to a document. Content, path, title and timestamps live in the owned
/// SourceFile, while description, owner and relationship kind are also written into the dictionary
/// returned by GetActions.
/// </summary>
public class EmbeddedFile : FileSource2
{
	private SourceFile sourceFile;

	private SettingsProvider owner;

	private AfRelationship kind;

	private bool hidden;

	private string description = string.Empty;

	private PropertyBag3 parameters = new PropertyBag3();

	/// <summary>
	/// Each constructor sets the description to the path. Because the description starts empty,
	/// this writes the entry unless the path is empty.
	/// </summary>
	public EmbeddedFile(string path) : base(path)
	{
		sourceFile = new SourceFile(path);
		SetDescription(path);
	}

	/// <summary>
	/// Null data or a null stream is rejected before any SourceFile is created.
	/// </summary>
	public EmbeddedFile(string path, byte[] data) : base(path)
	{
		if (data == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75576833));
		}
		sourceFile = new SourceFile(path, data);
		SetDescription(path);
	}

	public EmbeddedFile(string path, Stream stream) : base(path)
	{
		if (stream == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75576950));
		}
		sourceFile = new SourceFile(path, stream);
		SetDescription(path);
	}

	public bool GetHidden()
	{
		return hidden;
	}

	public void SetHidden(bool value)
	{
		hidden = value;
	}

	public override string Path()
	{
		return sourceFile.GetSourcePath();
	}

	public override void SetPath(string value)
	{
		sourceFile.SetSourcePath(value);
	}

	public byte[] GetData()
	{
		return sourceFile.GetFileData();
	}

	public void SetData(byte[] value)
	{
		sourceFile.SetFileData(value);
	}

	public string GetDescription()
	{
		return description;
	}

	/// <summary>
	/// The entry is rewritten only when the value differs from the current one.
	/// </summary>
	public void SetDescription(string value)
	{
		if (description != value)
		{
			description = value;
			GetActions().SetText(StringResolver.Decode(-75576796), description);
		}
	}

	public string GetTitle()
	{
		return sourceFile.GetDisplayName();
	}

	public void SetTitle(string value)
	{
		sourceFile.SetDisplayName(value);
	}

	public DateTime GetCreated()
	{
		return sourceFile.GetSizeStats().GetCreated();
	}

	public void SetCreated(DateTime value)
	{
		sourceFile.GetSizeStats().SetCreated(value);
	}

	public DateTime GetModified()
	{
		return sourceFile.GetSizeStats().GetUpdated();
	}

	public void SetModified(DateTime value)
	{
		sourceFile.GetSizeStats().SetUpdated(value);
	}

	public SettingsProvider GetOwner()
	{
		return owner;
	}

	/// <summary>
	/// Unlike SetDescription, this always writes the entry, even when the owner is unchanged or
	/// null.
	/// </summary>
	public void SetOwner(SettingsProvider value)
	{
		owner = value;
		GetActions().SetWrapped(StringResolver.Decode(-75576781), (ISource)owner);
	}

	internal SourceFile GetRecord()
	{
		return sourceFile;
	}

	public AfRelationship GetKind()
	{
		return kind;
	}

	public void SetKind(AfRelationship value)
	{
		kind = value;
		// The enum value is written as a PdfName built from the kind.
		GetActions().SetEntry(StringResolver.Decode(-75576813), (PdfObject2)new PdfName((Enum)kind));
	}

	protected override void Initialize()
	{
		base.Initialize();
		GetActions().SetEntry(StringResolver.Decode(-75520332), (PdfObject2)parameters);
	}

	/// <summary>
	/// Runs the step that adds the content reference and the file-name entries. The name is the
	/// file-name part of Path(), passed with the hidden flag to NormalizePath. The same TextValue
	/// instance is then stored under two keys.
	/// </summary>
	protected override void OnInitialize()
	{
		parameters[StringResolver.Decode(-75684969)] = (PdfObject2)new ValueReference((ISource)sourceFile);
		TextValue fileName = new TextValue(NormalizePath(System.IO.Path.GetFileName(Path()), GetHidden()));
		GetActions().SetEntry(StringResolver.Decode(-75684969), (PdfObject2)fileName);
		GetActions().SetEntry(StringResolver.Decode(-75576959), (PdfObject2)fileName);
	}
}

/// <summary>
/// Keeps the full flag value but records only its low three bits, so 13 (binary 1101) is stored as
/// 5.
/// </summary>
internal sealed class BitMaskSetter : ConfigStore
{
	internal override void SetFlags(int value)
	{
		flags = value;
		entries.Add((object)StringResolver.Decode(-75608833), (object)(value & 7));
	}
}

/// <summary>
/// Triple DES in encrypt-decrypt-encrypt form, built on DesCipher's key schedule and single-block
/// routine, with a block size of 8 bytes.
/// </summary>
internal sealed class TripleDesTransform : DesCipher
{
	private int[] firstKey;

	private int[] secondKey;

	private int[] thirdKey;

	private bool forEncryption;

	/// <summary>
	/// Accepts only a BinaryResource key of 16 or 24 bytes. Bytes 0-7 form the first key and bytes
	/// 8-15 the second; the second key's schedule is built for the opposite direction. A 24-byte
	/// key adds a third key from bytes 16-23, while a 16-byte key reuses the first key's schedule
	/// as the third.
	/// </summary>
	public override void Init(bool encrypting, ByteSource2 parameters)
	{
		if (!((object)parameters is BinaryResource))
		{
			throw new ArgumentException(StringResolver.Decode(-75932140));
		}
		byte[] key = ((BinaryResource)(object)parameters).ToArray();
		if (key.Length != 24)
		{
			if (key.Length != 16)
			{
				throw new ArgumentException(StringResolver.Decode(-75932399));
			}
		}
		forEncryption = encrypting;
		byte[] part1 = new byte[8];
		Array.Copy(key, 0, part1, 0, part1.Length);
		firstKey = DesCipher.GenerateSubKeys(encrypting, part1);
		byte[] part2 = new byte[8];
		Array.Copy(key, 8, part2, 0, part2.Length);
		secondKey = DesCipher.GenerateSubKeys(!encrypting, part2);
		if (key.Length == 24)
		{
			byte[] part3 = new byte[8];
			Array.Copy(key, 16, part3, 0, part3.Length);
			thirdKey = DesCipher.GenerateSubKeys(encrypting, part3);
			return;
		}
		thirdKey = firstKey;
	}

	/// <summary>
	/// Processes exactly one 8-byte block and requires Init first. Encryption applies the keys in
	/// order first, second, third; decryption applies them third, second, first. Both offsets must
	/// leave 8 bytes in their arrays. The intermediate results stay in a local buffer, so input and
	/// output may be the same array.
	/// </summary>
	public override int ProcessBlock(byte[] input, int inputOffset, byte[] output, int outputOffset)
	{
		if (firstKey == null)
		{
			throw new InvalidOperationException(StringResolver.Decode(-75932966));
		}
		if (inputOffset + 8 > input.Length)
		{
			throw new Exception(StringResolver.Decode(-75587274));
		}
		if (outputOffset + 8 > output.Length)
		{
			throw new Exception(StringResolver.Decode(-75931674));
		}
		byte[] block = new byte[8];
		if (forEncryption)
		{
			DesCipher.CryptBlock(firstKey, input, inputOffset, block, 0);
			DesCipher.CryptBlock(secondKey, block, 0, block, 0);
			DesCipher.CryptBlock(thirdKey, block, 0, output, outputOffset);
		}
		else
		{
			DesCipher.CryptBlock(thirdKey, input, inputOffset, block, 0);
			DesCipher.CryptBlock(secondKey, block, 0, block, 0);
			DesCipher.CryptBlock(firstKey, block, 0, output, outputOffset);
		}
		return 8;
	}

	/// <summary>
	/// The cipher keeps no chaining state between blocks, so there is nothing to reset.
	/// </summary>
	public override void Reset()
	{
	}

	public override int GetLength()
	{
		return 8;
	}

	public override string GetAlgorithmName()
	{
		return StringResolver.Decode(-75933037);
	}
}

internal sealed partial class TableDirectory : NativeHandleBase
{
	private RecordHeader[] records;

	private Dictionary<RecordHeader, Node> subtables;

	private bool loaded;

	private Node subtable;

	internal override uint GetHandle()
	{
		return KeyTable.HashKey003;
	}

	/// <summary>
	/// The selection happens once. A failed search still sets loaded, so later calls keep the null
	/// result rather than searching again.
	/// </summary>
	private void EnsureLoaded()
	{
		if (loaded)
		{
			return;
		}
		subtable = FindSubtable((ushort)3, (ushort)1);
		loaded = true;
	}

	/// <summary>
	/// Parses the subtable at this table's offset plus the record's GetTotal and caches it per
	/// record. PushPosition and PopPosition leave the reader where the caller had it.
	/// </summary>
	private Node LoadSubtable(BinaryPacketReader reader, RecordHeader record)
	{
		Node node;
		if (!subtables.TryGetValue(record, out node))
		{
			reader.PushPosition();
			reader.Seek(Offset() + record.GetTotal(), SeekOrigin.Begin);
			node = Node.ReadNode(reader);
			reader.PopPosition();
			subtables[record] = node;
		}
		return node;
	}

	/// <summary>
	/// Returns 0 when no subtable was selected.
	/// </summary>
	public ushort Lookup(ushort code)
	{
		EnsureLoaded();
		if (subtable == null)
		{
			return 0;
		}
		return subtable.Map(code);
	}

	/// <summary>
	/// Skips the leading ushort, then reads a count followed by that many record headers. Subtables
	/// themselves are not parsed here.
	/// </summary>
	public override void ReadFrom(BinaryPacketReader reader)
	{
		reader.ReadUInt16();
		ushort count = reader.ReadUInt16();
		records = new RecordHeader[count];
		subtables = new Dictionary<RecordHeader, Node>(count);
		for (int index = 0; index < count; index++)
		{
			RecordHeader record = new RecordHeader();
			record.Load(reader);
			records[index] = record;
		}
	}

	internal override void WriteTo(BinarySerializer writer)
	{
		EnsureLoaded();
		subtable.Write(writer);
	}

	/// <summary>
	/// Reads a subtable directly from the reader and marks it loaded, so EnsureLoaded will not
	/// replace it with a directory search.
	/// </summary>
	internal override void ReadElements(BinaryPacketReader reader)
	{
		subtable = Node.ReadNodeLenient(reader);
		loaded = true;
	}

	private sealed class RangePair
	{
		public ushort Start;

		public ushort End;
	}
}

/// <summary>
/// Collects distinct URLs taken from records and downloads the content behind each one.
/// </summary>
internal sealed class UrlFetcher
{
	private IList<string> urls = new List<string>();

	private PackageReader2 reader = new PackageReader2();

	internal UrlFetcher(ICollection<Record> records)
	{
		foreach (Record record in records)
		{
			AddRecord(record);
		}
	}

	internal UrlFetcher(Record record)
	{
		AddRecord(record);
	}

	/// <summary>
	/// Any failure while reading the URL is replaced by a generic Exception, so the original error
	/// is lost. A null URL is skipped.
	/// </summary>
	private void AddRecord(Record record)
	{
		try
		{
			string url = reader.ReadTitle(record);
			if (url != null)
			{
				AddUrl(url);
			}
		}
		catch
		{
			throw new Exception(StringResolver.Decode(-75924627));
		}
	}

	/// <summary>
	/// Duplicates are ignored, so each URL is downloaded at most once.
	/// </summary>
	protected void AddUrl(string url)
	{
		if (!urls.Contains(url))
		{
			urls.Add(url);
		}
	}

	/// <summary>
	/// Returns null for a null record. With no collected URLs it falls back to the given URL, or
	/// else to the record's own. If neither is found the list stays empty and no error is raised.
	/// </summary>
	internal ICollection<byte[]> DownloadAll(Record record, string url)
	{
		if (record == null)
		{
			return null;
		}
		List<string> targets = new List<string>(urls);
		if (targets.Count == 0)
		{
			try
			{
				if (url == null)
				{
					url = reader.ReadTitle(record);
				}
				if (url == null)
				{
					throw new ArgumentNullException();
				}
				targets.Add(url);
			}
			catch (Exception)
			{
			}
		}
		List<byte[]> results = new List<byte[]>();
		foreach (string target in targets)
		{
			try
			{
				// Each response is read in 1024-byte chunks until Read returns 0. A target that
				// fails at any point is skipped silently, so there can be fewer results than
				// targets.
				Stream responseStream = ((HttpWebResponse)((HttpWebRequest)WebRequest.Create(target)).GetResponse()).GetResponseStream();
				byte[] buffer = new byte[1024];
				MemoryStream content = new MemoryStream();
				try
				{
					while (true)
					{
						int read = responseStream.Read(buffer, 0, buffer.Length);
						if (read <= 0)
						{
							break;
						}
						content.Write(buffer, 0, read);
					}
				}
				finally
				{
					try
					{
						responseStream.Close();
					}
					catch
					{
					}
				}
				results.Add(content.ToArray());
			}
			catch (Exception)
			{
			}
		}
		return results;
	}
}

internal sealed class HexDumpDecoder
{
	/// <summary>
	/// Joins all lines, dropping the line breaks, then reads hex digit pairs. Other characters are
	/// ignored, and reading stops at the first '&gt;'.
	/// </summary>
	public byte[] DecodeHexDump(byte[] data)
	{
		StringBuilder digits = new StringBuilder();
		StringBuilder text = new StringBuilder();
		MemoryStream input = new MemoryStream(data);
		StreamReader reader = new StreamReader(input);
		string line;
		while (true)
		{
			line = reader.ReadLine();
			if (line == null)
			{
				break;
			}
			text.Append(line);
		}
		reader.Close();
		input.Close();
		int length = text.Length;
		int pending = 0;
		MemoryStream output = new MemoryStream();
		for (int index = 0; index < length; index++)
		{
			char ch = text[index];
			if (ch >= '0' && ch <= '9' || (ch >= 'a' && ch <= 'f' || ch >= 'A' && ch <= 'F'))
			{
				digits.Append(ch);
				if (pending == 1)
				{
					// Each pair is written as a single byte. For "4f" the value is 0x4F, so the
					// byte written is 4F.
					int value = Convert.ToInt32(digits.ToString(), 16);
					output.WriteByte((byte)value);
					pending = 0;
					digits = new StringBuilder();
				}
				else
				{
					pending++;
				}
			}
			if (ch == '>')
			{
				break;
			}
		}
		// A lone trailing digit is padded with '0', so "A>" yields the value 0xA0.
		if (pending == 1)
		{
			digits.Append('0');
			int last = Convert.ToInt32(digits.ToString(), 16);
			output.WriteByte((byte)last);
		}
		output.Close();
		return output.ToArray();
	}
}

/// <summary>
/// Reads big-endian values by reversing the bytes before BitConverter. This assumes a little-endian
/// host.
/// </summary>
internal sealed class EndianReader
{
	private BinaryReader reader;

	/// <summary>
	/// Single-byte strings are decoded with code page 1252.
	/// </summary>
	private readonly Encoding encoding = Encoding.GetEncoding(1252);

	public EndianReader(BinaryReader reader)
	{
		if (reader == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75617832));
		}
		this.reader = reader;
	}

	public BinaryReader GetReader()
	{
		return reader;
	}

	public void SetReader(BinaryReader value)
	{
		reader = value;
	}

	public Stream GetBaseStream()
	{
		return reader.BaseStream;
	}

	/// <summary>
	/// Closes the base stream and then the reader, and drops the reader so that a second call does
	/// nothing. SetReader is needed before any further read.
	/// </summary>
	public void CloseReader()
	{
		if (reader != null)
		{
			if (reader.BaseStream != null)
			{
				reader.BaseStream.Close();
			}
			reader.Close();
			reader = null;
		}
	}

	/// <summary>
	/// On a stream that cannot seek, this and Skip do nothing and the position stays unchanged.
	/// </summary>
	public void SeekTo(long position)
	{
		if (reader.BaseStream.CanSeek)
		{
			reader.BaseStream.Position = position;
		}
	}

	public void Skip(long count)
	{
		SeekTo(reader.BaseStream.Position + count);
	}

	/// <summary>
	/// Reverses the array in place and returns that same array.
	/// </summary>
	public byte[] ReverseBytes(byte[] bytes)
	{
		if (bytes == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75617833));
		}
		Array.Reverse(bytes);
		return bytes;
	}

	/// <summary>
	/// If fewer bytes remain than the type needs, BitConverter throws here; ReadUInt32 instead
	/// returns 0.
	/// </summary>
	public long ReadInt64()
	{
		byte[] bytes = reader.ReadBytes(8);
		bytes = ReverseBytes(bytes);
		return BitConverter.ToInt64(bytes, 0);
	}

	public ulong ReadUInt64()
	{
		byte[] bytes = reader.ReadBytes(8);
		bytes = ReverseBytes(bytes);
		return BitConverter.ToUInt64(bytes, 0);
	}

	public int ReadInt32()
	{
		byte[] bytes = reader.ReadBytes(4);
		bytes = ReverseBytes(bytes);
		return BitConverter.ToInt32(bytes, 0);
	}

	public uint ReadUInt32()
	{
		byte[] bytes = reader.ReadBytes(4);
		bytes = ReverseBytes(bytes);
		uint value = 0u;
		if (bytes.Length < 4)
		{
			return value;
		}
		value = BitConverter.ToUInt32(bytes, 0);
		return value;
	}

	public short ReadInt16()
	{
		byte[] bytes = reader.ReadBytes(2);
		bytes = ReverseBytes(bytes);
		return BitConverter.ToInt16(bytes, 0);
	}

	public ushort ReadUInt16()
	{
		byte[] bytes = reader.ReadBytes(2);
		bytes = ReverseBytes(bytes);
		return BitConverter.ToUInt16(bytes, 0);
	}

	public byte ReadByte()
	{
		return reader.ReadByte();
	}

	/// <summary>
	/// Takes the integer part from the first two bytes and the fraction from the next two divided
	/// by 16384, consuming four bytes. For 00 01 20 00 the result is 1 + 8192/16384 = 1.5.
	/// </summary>
	public float ReadF2Dot14()
	{
		byte[] bytes = reader.ReadBytes(2);
		bytes = ReverseBytes(bytes);
		short integer = BitConverter.ToInt16(bytes, 0);
		bytes = reader.ReadBytes(2);
		bytes = ReverseBytes(bytes);
		float fraction = BitConverter.ToInt16(bytes, 0) / 16384f;
		return integer + fraction;
	}

	public byte[] ReadBytes(int count)
	{
		return reader.ReadBytes(count);
	}

	public string ReadString(int count)
	{
		return ReadString(count, false);
	}

	/// <summary>
	/// When unicode is true, the bytes are decoded as big-endian UTF-16, so count should be even.
	/// </summary>
	public string ReadString(int count, bool unicode)
	{
		string text = null;
		if (unicode)
		{
			byte[] bytes = ReadBytes(count);
			text = Encoding.BigEndianUnicode.GetString(bytes, 0, bytes.Length);
		}
		else
		{
			byte[] bytes = ReadBytes(count);
			text = encoding.GetString(bytes, 0, bytes.Length);
		}
		return text;
	}

	public string ReadUtf8String(int count)
	{
		byte[] bytes = ReadBytes(count);
		return Encoding.UTF8.GetString(bytes, 0, bytes.Length);
	}

	/// <summary>
	/// Keeps reading until count bytes arrive or the stream ends, and returns the total actually
	/// read, which may be less than count.
	/// </summary>
	public int ReadInto(byte[] buffer, int offset, int count)
	{
		if (buffer == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75617822));
		}
		int total = 0;
		int read = 0;
		do
		{
			read = reader.Read(buffer, offset + total, count - total);
			if (read <= 0)
			{
				break;
			}
			total += read;
		} while (total < count);
		return total;
	}
}

public sealed class FlagBox
{
	private bool enabled;

	public bool GetEnabled()
	{
		return enabled;
	}

	public void SetEnabled(bool value)
	{
		enabled = value;
	}
}
