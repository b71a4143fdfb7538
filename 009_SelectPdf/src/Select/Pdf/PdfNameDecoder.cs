/*
 * Holds static name tables and a length-class table, loaded once per process, plus per-instance
 * lookup tables for one encoding and one embedded font. The static constructor fills the tables
 * and the shared lock object before any instance exists. The instance constructor rejects a null
 * encoding or font, stores both, and sets the handle to IntPtr.Zero.
 */
using System;
using System.Collections;
using System.Resources;
using System.Text;
using Select.Pdf;
namespace Select.Pdf;

internal sealed partial class PdfNameDecoder
{
	private enum HashVariant
	{
		Hash10,
		Hash31
	}

	private static string[] primaryNames;

	private static string[] extendedNames;

	private static int[] lengthClasses;

	private static Encoding defaultEncoding;

	private System.Text.Encoding encoding;

	private string prefix = string.Empty;

	private int[] codes;

	private bool enabled = true;

	private System.Collections.Hashtable nameTable;

	private Hashtable codeTable;

	private System.Collections.Hashtable reverseNameTable;

	private Hashtable reverseCodeTable;

	private IntPtr handle;

	private char[] characters;

	private bool loaded;

	private ArrayList entries;

	private System.Collections.Hashtable glyphTable;

	private Hashtable widthTable;

	private IndexBuffer indexBuffer;

	private int[] offsets;

	private int count;

	private byte[] buffer;

	private byte[] secondaryBuffer;

	private int position;

	public static object syncRoot;

	private EmbeddedFont font;

	private PackedHeader header;

	static PdfNameDecoder()
	{
		syncRoot = new object();
		// primaryNames has nine entries; extendedNames holds one extra entry first and then the
		// same nine ids in the same order, so extendedNames[i + 1] matches primaryNames[i].
		primaryNames = new string[9] { StringResolver.Decode(-75517034), StringResolver.Decode(-75517011), StringResolver.Decode(-75516934), StringResolver.Decode(-75516987), StringResolver.Decode(-75516943), StringResolver.Decode(-75517044), StringResolver.Decode(-75516945), StringResolver.Decode(-75516978), StringResolver.Decode(-75517095) };

		extendedNames = new string[10] { StringResolver.Decode(-75516976), StringResolver.Decode(-75517034), StringResolver.Decode(-75517011), StringResolver.Decode(-75516934), StringResolver.Decode(-75516987), StringResolver.Decode(-75516943), StringResolver.Decode(-75517044), StringResolver.Decode(-75516945), StringResolver.Decode(-75516978), StringResolver.Decode(-75517095) };

		// Maps an index from 0 to 20 to a class from 0 to 4. Indices 0 and 1 give 0, 2 to 3 give
		// 1, 4 to 7 give 2, 8 to 15 give 3, and 16 to 20 give 4. For example, index 10 gives 3.
		// Any index above 20 is outside the array.
		lengthClasses = new int[21]
		{ 0, 0, 1, 1, 2, 2, 2, 2, 3, 3,
			3, 3, 3, 3, 3, 3, 4, 4, 4, 4,
			4 };

		defaultEncoding = Encoding.GetEncoding(StringResolver.Decode(-75627760));
	}

	public PdfNameDecoder(Encoding encoding, EmbeddedFont font)
	{
		if (encoding == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.encoding = encoding;
		this.font = font;
		// Instances start with no native handle; any later code that uses handle must treat
		// IntPtr.Zero as not yet set.
		SetHandle(IntPtr.Zero);
	}
}
