/*
 * Supports page capture and font and image decoding. VideoRecorder checks, when it is built, that
 * the configured external tool can be launched, and later stops the page's screencast at most
 * once. FrameTreeBuilder gathers accessibility nodes into a list, and SerializeTree keeps only the
 * nodes in such a list, hoisting dropped nodes' output to their nearest kept ancestor.
 * NodeDecorator wraps a pixel surface and rewrites sample bits after each copy.
 * CompositeGlyphComponent decodes one composite-glyph record into a flag word, glyph index and
 * affine matrix, while GrowableBitSet and BinaryDataReader are standalone storage and byte-reading
 * utilities.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading.Tasks;

internal sealed class VideoRecorder : System.IAsyncDisposable
{
	private readonly BrowserPage _page;

	private bool _stopped;

	internal VideoRecorder(BrowserPage page, ExportOptions options)
	{
		_page = page;
		string fileName = options.FfmpegPath ?? StringResolver.Decode(-75655759);

		// The tool is started and killed at once only to prove it can be launched; any launch
		// failure is rethrown as ParseException with the cause's message appended.
		try
		{
			var startInfo = new ProcessStartInfo(fileName)
			{
				UseShellExecute = false,
				RedirectStandardOutput = true,
				RedirectStandardError = true,
				CreateNoWindow = true
			};
			using (Process process = Process.Start(startInfo))
			{
				// Process.Start can return null, hence the conditional call.
				process?.Kill();
			}
		}
		catch (Exception ex)
		{
			throw new ParseException(StringResolver.Decode(-75655870) + ex.Message, ex);
		}
	}

	public async Task StopAsync()
	{
		if (_stopped)
		{
			return;
		}
		// The flag is set before awaiting, so a second call returns at once even while the first
		// stop is still in progress.
		_stopped = true;
		await _page.StopScreencastAsync().ConfigureAwait(continueOnCapturedContext: false);
	}

	public async ValueTask DisposeAsync()
	{
		await StopAsync().ConfigureAwait(continueOnCapturedContext: false);
		GC.SuppressFinalize(this);
	}
}
internal sealed partial class FrameTreeBuilder : IProcessor
{
	private readonly Func<string> _getFrameId;

	private readonly Func<IScriptRealm> _realmProvider;

	private ApiClient _client;

	internal FrameTreeBuilder(ApiClient client, Func<string> getFrameId, Func<IScriptRealm> realmProvider)
	{
		_client = client;
		_getFrameId = getFrameId;
		_realmProvider = realmProvider;
	}

	internal void SetClient(ApiClient client)
	{
		_client = client;
	}

	private void CollectInterestingNodes(List<AxNode> result, AxNode validRoot, bool cutoffReached)
	{
		// Nodes holding an iframe snapshot are always kept so the snapshot can be attached during
		// serialization.
		if (validRoot.IsInteresting(cutoffReached) || validRoot.IframeSnapshot != null)
		{
			result.Add(validRoot);
		}
		if (validRoot.IsLeafNode())
		{
			return;
		}
		// Once a control has been passed, cutoffReached stays true for all of its descendants.
		cutoffReached = cutoffReached || validRoot.IsControl();
		foreach (AxNode child in validRoot.Children)
		{
			CollectInterestingNodes(result, child, cutoffReached);
		}
	}

	/// <summary>
	/// Builds bottom-up: children are serialized first, and a node missing from validRoots returns
	/// its children's output flattened so it moves up to the nearest kept ancestor. When validRoots
	/// is null the comparison yields false, so every node is kept.
	/// </summary>
	private SerializedAxNode[] SerializeTree(AxNode root, List<AxNode> validRoots)
	{
		List<SerializedAxNode> list = new List<SerializedAxNode>();
		foreach (AxNode child in root.Children)
		{
			list.AddRange(SerializeTree(child, validRoots));
		}
		if (validRoots?.Contains(root) == false)
		{
			return list.ToArray();
		}
		SerializedAxNode serialized = root.Serialize();
		if (list.Count > 0)
		{
			serialized.Children = list.ToArray();
		}
		if (root.IframeSnapshot != null)
		{
			SerializedAxNode obj = serialized;
			if (obj.Children == null)
			{
				obj.Children = Array.Empty<SerializedAxNode>();
			}
			// The iframe snapshot is always appended after the node's own serialized children.
			List<SerializedAxNode> list2 = new List<SerializedAxNode>(serialized.Children) { root.IframeSnapshot };
			serialized.Children = list2.ToArray();
		}
		return new SerializedAxNode[1] { serialized };
	}
}
internal sealed class NodeDecorator : ForwardingWrapper, ISurface, IDimensional, IVector
{
	private ShiftTable _shiftTable;

	private ISurface _next;

	private static readonly string[][] LookupTable = new string[1][] { new string[4]
	{
		StringResolver.Decode(-75526941),
		null,
		StringResolver.Decode(-75526915),
		null
	} };

	[SpecialName]
	public int Width()
	{
		return _next.Width();
	}

	[SpecialName]
	public int Height()
	{
		return _next.Height();
	}

	internal NodeDecorator(ISurface next, ShiftTable sm)
		: base(next)
	{
		_next = next;
		_shiftTable = sm;
	}

	public static string[][] GetLookupTable()
	{
		return LookupTable;
	}

	public override QuadNode GetNode(int em, int percent)
	{
		return ((IDimensional)_next).GetNode(em, percent);
	}

	public PixelFormat2 Blit(int x, int y, int height, QuadNode emHeight, PixelFormat2 array)
	{
		return Copy(x, y, height, emHeight, array);
	}

	public PixelFormat2 Copy(int x, int y, int height, QuadNode emHeight, PixelFormat2 array)
	{
		array = _next.Copy(x, y, height, emHeight, array);
		bool flag = false;
		if (_shiftTable == null || _shiftTable.GetShift(Normalize(), x) == null)
		{
			flag = true;
		}
		if (flag || array == null)
		{
			return array;
		}
		int[] int2 = (int[])array.GetValue();
		_ = array.x;
		_ = array.y;
		int argz = array.stride;
		int argA = array.height;
		int id = (int)_shiftTable.GetShift(Normalize(), x);
		// Selects the depth bits just below the sign bit, and num2 selects every bit beneath them;
		// for depth 8, num is 0x7F800000 and num2 is 0x007FFFFF.
		int num = (1 << emHeight.depth) - 1 << 31 - emHeight.depth;
		int num2 = ~num & 0x7fffffff;
		int num3 = array.bytesPerPixel - argz;
		// Walks backwards from the last sample of the last row; num3 is the gap skipped between
		// rows. With offset 0, stride 4, bytesPerPixel 6 and height 2, it visits indices 9..6 and
		// then 3..0.
		int num4 = array.offset + array.bytesPerPixel * (argA - 1) + argz - 1;
		for (int i = argA; i > 0; i--)
		{
			for (int num5 = argz; num5 > 0; num5--)
			{
				int num6 = int2[num4];
				// When the top depth bits are empty the sample is shifted left by the table's
				// amount with the sign bit kept; otherwise any low bits are cleared and replaced
				// by the single bit 30 - depth.
				if ((num6 & num) == 0)
				{
					int2[num4] = (num6 & int.MinValue) | (num6 << id);
				}
				else if ((num6 & num2) != 0)
				{
					int2[num4] = (num6 & ~num2) | (1 << 30 - emHeight.depth);
				}
				num4--;
			}
			num4 -= num3;
		}
		return array;
	}

	internal static NodeDecorator Create(ISurface next, ByteWriter subsetTag, ParameterSet2 m)
	{
		ByteWriter obj = subsetTag;
		obj.Register('R', ByteWriter.Pack(LookupTable));
		// When this lookup finds an entry no shift table is used; otherwise the shift table is
		// m.Transform, which may itself be null.
		if (subsetTag.Register(StringResolver.Decode(-75526941)) != null)
		{
			return new NodeDecorator(next, null);
		}
		if (m.Transform != null)
		{
			return new NodeDecorator(next, m.Transform);
		}
		return new NodeDecorator(next, null);
	}
}
internal sealed class CompositeGlyphComponent
{
	private ushort _flags;

	private ushort _glyphIndex;

	private Matrix _transform;

	public ushort GetFlags()
	{
		return _flags;
	}

	private void SetFlags(ushort value)
	{
		_flags = value;
	}

	public ushort GetGlyphIndex()
	{
		return _glyphIndex;
	}

	private void SetGlyphIndex(ushort value)
	{
		_glyphIndex = value;
	}

	public Matrix GetTransform()
	{
		return _transform;
	}

	private void SetTransform(Matrix value)
	{
		_transform = value;
	}

	internal bool HasFlag(byte bit)
	{
		return TestBit(GetFlags(), bit);
	}

	public bool TestBit(int test, byte bit)
	{
		return (test & (1 << (int)bit)) != 0;
	}

	/// <summary>
	/// Computes x' = Elements[0]*x + Elements[2]*y + OffsetX and y' = Elements[1]*x + Elements[3]*y
	/// + OffsetY. With a scale of 2 on both axes and offset (10, 0), the point (3, 4) becomes (16,
	/// 8).
	/// </summary>
	public PointF Transform(PointF p)
	{
		double num = p.X;
		double num2 = p.Y;
		double offsetX = _transform.Elements[0] * num + _transform.Elements[2] * num2 + _transform.OffsetX;
		double offsetY = _transform.Elements[1] * num + _transform.Elements[3] * num2 + _transform.OffsetY;
		return new PointF((float)offsetX, (float)offsetY);
	}

	public void Read(ByteReader3 stream)
	{
		_flags = stream.ReadUInt16();
		_glyphIndex = stream.ReadUInt16();
		int num = 0;
		int num2 = 0;
		// Following the TrueType composite layout, flag bit 0 selects 16-bit arguments over 8-bit
		// ones, and bit 1 marks them as x/y offsets; otherwise the arguments are read only to
		// advance the stream and the offset stays zero.
		if (HasFlag(0))
		{
			if (HasFlag(1))
			{
				num = stream.ReadInt16();
				num2 = stream.ReadInt16();
			}
			else
			{
				stream.ReadUInt16();
				stream.ReadUInt16();
			}
		}
		else if (HasFlag(1))
		{
			num = stream.ReadSByte();
			num2 = stream.ReadSByte();
		}
		else
		{
			stream.ReadSByte();
			stream.ReadSByte();
		}
		float num3 = 1f;
		float num6 = 0f;
		float num7 = 0f;
		float num8 = 1f;
		// Bit 3 gives one uniform scale, bit 6 separate x and y scales, bit 7 a full 2x2 matrix,
		// each read as 2.14 fixed-point values; with none set the matrix is the identity.
		if (HasFlag(3))
		{
			num8 = (num3 = stream.ReadF2Dot14());
		}
		else if (HasFlag(6))
		{
			num3 = stream.ReadF2Dot14();
			num8 = stream.ReadF2Dot14();
		}
		else if (HasFlag(7))
		{
			num3 = stream.ReadF2Dot14();
			num6 = stream.ReadF2Dot14();
			num7 = stream.ReadF2Dot14();
			num8 = stream.ReadF2Dot14();
		}
		_transform = new Matrix(num3, num6, num7, num8, (float)num, (float)num2);
	}
}
internal sealed class GrowableBitSet
{
	private int _dimension;

	private uint[] _words;

	internal GrowableBitSet(int dimension)
	{
		_dimension = dimension;
		// Rounds up to whole 32-bit words: a dimension of 40 gives 71 >> 5 = 2 words.
		_words = new uint[WordIndex(dimension + 31)];
	}

	/// <summary>
	/// Sets every bit from start through end inclusive, growing storage as needed; it does nothing
	/// when start is greater than end.
	/// </summary>
	internal void SetRange(int start, int end)
	{
		for (int i = start; i <= end; i++)
		{
			int num = WordIndex(i);
			EnsureCapacity(num + 1);
			_words[num] |= (uint)(1 << (i & 0x1F));
		}
	}

	internal void Set(int i)
	{
		int num = WordIndex(i);
		EnsureCapacity(num + 1);
		_words[num] |= (uint)(1 << (i & 0x1F));
	}

	/// <summary>
	/// Returns false for any index at or above the constructed dimension, even if Set stored that
	/// bit.
	/// </summary>
	internal bool Get(int i)
	{
		bool result = false;
		if (i < _dimension)
		{
			int num = WordIndex(i);
			result = ((_words[num] & (1 << (i & 0x1F))) != 0L);
		}
		return result;
	}

	private int WordIndex(int i)
	{
		return i >> 5;
	}

	private void EnsureCapacity(int size)
	{
		if (size > _words.Length)
		{
			// Doubles the length, or grows straight to size when doubling is not enough: a length
			// of 2 needing 5 becomes 5. A length of 0 always takes size.
			int num = 2 * _words.Length;
			if (num < size)
			{
				num = size;
			}
			uint[] array = new uint[num];
			Array.Copy(_words, array, _words.Length);
			_words = array;
		}
	}
}
internal abstract class BinaryDataReader
{
	private bool _bigEndian;

	internal abstract byte ReadByte();

	internal abstract byte[] ReadBytes(int p0);

	internal abstract void ReadInto(byte[] p0, int p1, int p2);

	internal abstract void Seek(long p0);

	internal abstract bool TrySeek(long p0);

	internal abstract long Position();

	/// <summary>
	/// Readers default to big-endian byte order.
	/// </summary>
	protected BinaryDataReader()
	{
		_bigEndian = true;
	}

	protected BinaryDataReader(bool bigEndian)
	{
		_bigEndian = bigEndian;
	}

	internal bool IsBigEndian()
	{
		return _bigEndian;
	}

	internal void SetBigEndian(bool bigEndian)
	{
		_bigEndian = bigEndian;
	}

	internal ushort ReadUInt16()
	{
		if (IsBigEndian())
		{
			// Operands are evaluated left to right, so the first byte read is the high byte here;
			// bytes 0x12, 0x34 give 0x1234, and 0x3412 in little-endian order.
			return (ushort)((ReadByte() << 8) | ReadByte());
		}
		return (ushort)(ReadByte() | (ReadByte() << 8));
	}

	internal int ReadInt32()
	{
		if (IsBigEndian())
		{
			return (ReadByte() << 24) | (ReadByte() << 16) | (ReadByte() << 8) | ReadByte();
		}
		return ReadByte() | (ReadByte() << 8) | (ReadByte() << 16) | (ReadByte() << 24);
	}

	internal sbyte ReadSByte()
	{
		return (sbyte)ReadByte();
	}

	internal string ReadNullTerminatedString(int length, Encoding enc)
	{
		byte[] array = ReadNullTerminatedBytes(length);
		return enc.GetString(array, 0, array.Length);
	}

	/// <summary>
	/// Reads at most count bytes and stops after the first zero, which is consumed but excluded
	/// from the result; when no zero appears, all count bytes are returned.
	/// </summary>
	internal byte[] ReadNullTerminatedBytes(int count)
	{
		byte[] array = new byte[count];
		int i;
		for (i = 0; i < array.Length && (array[i] = ReadByte()) != 0; i++)
		{
		}
		if (i == count)
		{
			return array;
		}
		byte[] array2 = new byte[i];
		if (i > 0)
		{
			Array.Copy(array, array2, i);
		}
		return array2;
	}

	/// <summary>
	/// Reads exactly length bytes and decodes them all, so embedded zero bytes remain in the
	/// string.
	/// </summary>
	internal string ReadString(int length, Encoding enc)
	{
		byte[] array = ReadBytes(length);
		return enc.GetString(array, 0, array.Length);
	}
}
