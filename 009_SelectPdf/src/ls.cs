/*
 * Declares plain data records for native calls and layout: handles with owners, regions and boxes,
 * fonts, pixel formats, colours, scaled sizes, and file and packet headers. It also declares an
 * abstract path item that can be cloned and visited with an AffineMatrix2. The records have no
 * behaviour; callers fill and read the fields directly, and every field carries DebuggerBrowsable
 * Never, which hides it from the debugger's variable windows. A sealed NativeMethods class exposes
 * three user32 SendMessage imports that differ only in lParam: a plain int, or a
 * PrinterSettingsData or CharacterFormat struct passed by reference.
 */
using System.Diagnostics;
using System.Runtime.InteropServices;

/// <summary>
/// Pairs an int handle with an owner of type mw; nothing in the struct checks that the two belong
/// together.
/// </summary>
internal struct HandleOwner
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Handle;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public mw Owner;
}
/// <summary>
/// Holds edge coordinates and a separate Width and Height, and neither is derived from the other.
/// Writers must set both, because Right minus Left is never recomputed into Width.
/// </summary>
internal struct ItemRegion
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Left;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Top;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Right;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Bottom;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Width;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Height;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Flags;

	/// <summary>
	/// Unsigned, unlike the int Flags above, so a value with the top bit set reads as positive
	/// rather than negative.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public uint Mask;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Count;

	/// <summary>
	/// Pointer-sized: four bytes in a 32-bit process and eight in a 64-bit one, so the size of this
	/// struct depends on the process.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public nint Pointer;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Reserved;

	/// <summary>
	/// An array reference: copying the struct copies only the reference, so both copies share one
	/// array. A default instance holds null here.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int[] Items;
}
/// <summary>
/// Sequential layout is already the default for C# structs, so this attribute only states the field
/// order explicitly; fields are laid out in declaration order.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal struct TextSpan
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Index;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Length;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public beb Cursor;
}
/// <summary>
/// Five ints and a uint, all four bytes wide, so sequential layout places them back to back with no
/// padding: 24 bytes in total.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal struct BoxInfo
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int X;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Y;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Width;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Height;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Depth;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public uint Flags;
}
/// <summary>
/// Wraps a single BoundsRect; a default instance holds BoundsRect's default value.
/// </summary>
internal struct BoundsValue
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public BoundsRect Value;
}
/// <summary>
/// Pairs an int code with a LogFont; no valid range for Code is enforced here.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal struct CodedFont
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Code;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public LogFont Target;
}
internal struct TaggedEntry
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Tag;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public feg Entry;
}
/// <summary>
/// Capacity is static, so it belongs to the type, adds nothing to each instance's size and is
/// shared everywhere. Being readonly, it can only be assigned by a static initializer or a static
/// constructor of this struct.
/// </summary>
internal struct BufferDefaults
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal static readonly int Capacity;
}

/// <summary>
/// Base for path items. Clone is declared to return PathItem, so callers get the base type back and
/// must cast to reach members of a derived type. Visit receives an AffineMatrix2 for each item.
/// </summary>
internal abstract class PathItem
{
	public abstract PathItem Clone();

	public abstract void Visit(AffineMatrix2 matrix);
}

/// <summary>
/// A wide record mixing sizes, styles, coordinates, colours, PackedPoint2 values and four IntPtr
/// fields; the IntPtr fields make its total size differ between 32-bit and 64-bit processes.
/// </summary>
internal struct FileHeader
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public uint Size;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public mg Owner;

	/// <summary>
	/// A byte, so values range from 0 to 255; assigning a larger int needs an explicit cast that
	/// keeps only the low eight bits.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public byte Kind;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public Panose Handle;

	/// <summary>
	/// Style and ExStyle are separate unsigned words; the struct does not combine them or check
	/// them against each other.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public uint Style;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public uint ExStyle;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int X;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Y;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Width;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public uint Attributes;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Left;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Top;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public uint Mask;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public uint Color;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public uint Reserved;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public GlyphBounds Icon;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Count;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Depth;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public uint Rank;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public uint Level;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public PackedPoint2 Brush;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public PackedPoint2 Pen;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public PackedPoint2 Font;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public PackedPoint2 Cursor;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public uint Hint;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Priority;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Margin;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Border;

	/// <summary>
	/// These four IntPtr fields hold raw native values; the struct neither owns nor frees whatever
	/// they refer to.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public System.IntPtr Data;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public System.IntPtr Extra;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public System.IntPtr Context;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public System.IntPtr Token;
}
/// <summary>
/// Three ints in declaration order, 12 bytes with sequential layout.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal struct FontProperties
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Major;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Minor;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Patch;
}
/// <summary>
/// Length and the Payload array are independent fields, and nothing ties Length to Payload.Length.
/// A default instance has Length 0 and a null Payload.
/// </summary>
internal struct PacketHeader
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Version;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Type;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Length;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Sequence;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Checksum;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Flags;

	/// <summary>
	/// An array reference: copying the header shares this array between the copies, so a change
	/// made through one is seen by the other.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public byte[] Payload;
}
/// <summary>
/// Carries a box as X, Y, Width and Height and also a separate BoundsRect; neither is derived from
/// the other, so writers must keep them consistent.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal struct RegionBox
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int X;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Y;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Width;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Height;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public BoundsRect Region;
}
/// <summary>
/// Has no layout attribute, but as a C# struct it is still laid out sequentially. The masks are
/// ints, while the bit counts and shifts are bytes, each capped at 255.
/// </summary>
internal struct PixelFormatInfo
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Size;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Depth;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int RedMask;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int GreenMask;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int BlueMask;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int AlphaMask;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Stride;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Planes;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Bits;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Flags;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Format;

	/// <summary>
	/// These eight byte fields follow the eleven ints, so they start at offset 44 under sequential
	/// layout (11 × 4).
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public byte RedBits;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public byte GreenBits;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public byte BlueBits;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public byte AlphaBits;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public byte RedShift;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public byte GreenShift;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public byte BlueShift;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public byte AlphaShift;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public byte Spare;
}
/// <summary>
/// Unlike the other records, these fields are internal, so only code in this assembly can reach
/// them.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal struct ScaledSize
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal int Width;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal int Height;

	/// <summary>
	/// The scale and offset fields are ushort, from 0 to 65535. An explicit cast from a larger int
	/// wraps in the default unchecked context: for example, (ushort)70000 stores 4464, which is
	/// 70000 − 65536.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal ushort ScaleX;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal ushort ScaleY;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal ushort OffsetX;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal ushort OffsetY;
}
/// <summary>
/// Wrappers around the user 32 dll.
/// </summary>
internal sealed class NativeMethods
{		
	/// <summary>
	/// Sends the specified message to a window or windows.  The function calls the window procedure
	/// for the specified window and does not return until the window procedure has processed the message.
	/// </summary>
	/// <param name="hWnd">handle to the window whose window procedure will receive the message.
	/// If this parameter is HWND_BROADCAST ((HWND)0xffff), the message is sent to all
	/// top-level windows in the system, including disabled or invisible unowned windows, overlapped
	/// windows, and pop-up windows; but the message is not sent to child windows. </param>
	/// <param name="msg">specifies the message to be sent.</param>
	/// <param name="wParam">specifies additional message-specific information.</param>
	/// <param name="lParam">specifies additional message-specific information.</param>
	/// <returns>Integer.  The return value specifies the result of the message processing; it depends
	/// on the message sent.</returns>
	[DllImport("user32.dll", CharSet=CharSet.Auto)]
	internal static extern int SendMessage(HandleRef hWnd, int msg, int wParam, int lParam);

	/// <summary>
	/// Sends the specified message to a window or windows.  The function calls the window procedure
	/// for the specified window and does not return until the window procedure has processed the message.
	/// </summary>
	/// <param name="hWnd">handle to the window whose window procedure will receive the message.
	/// If this parameter is HWND_BROADCAST ((HWND)0xffff), the message is sent to all
	/// top-level windows in the system, including disabled or invisible unowned windows, overlapped
	/// windows, and pop-up windows; but the message is not sent to child windows. </param>
	/// <param name="msg">specifies the message to be sent.</param>
	/// <param name="wParam">specifies additional message-specific information.</param>
	/// <param name="lParam">specifies additional message-specific information.</param>
	/// <returns>Integer.  The return value specifies the result of the message processing; it depends
	/// on the message sent.</returns>
	[DllImport("user32.dll", CharSet=CharSet.Auto)]
	internal static extern int SendMessage(HandleRef hWnd, int msg, int wParam, ref PrinterSettingsData lParam);

	/// <summary>
	/// Sends the specified message to a window or windows.  The function calls the window procedure
	/// for the specified window and does not return until the window procedure has processed the message.
	/// </summary>
	/// <param name="hWnd">handle to the window whose window procedure will receive the message.
	/// If this parameter is HWND_BROADCAST ((HWND)0xffff), the message is sent to all
	/// top-level windows in the system, including disabled or invisible unowned windows, overlapped
	/// windows, and pop-up windows; but the message is not sent to child windows. </param>
	/// <param name="msg">specifies the message to be sent.</param>
	/// <param name="wParam">specifies additional message-specific information.</param>
	/// <param name="lParam">specifies additional message-specific information.</param>
	/// <returns>Integer.  The return value specifies the result of the message processing; it depends
	/// on the message sent.</returns>
	[DllImport("user32.dll", CharSet=CharSet.Auto)]
	internal static extern int SendMessage(HandleRef hWnd, int msg, int wParam, ref CharacterFormat lParam);
}

/// <summary>
/// Eight ushort channels in sequence, 16 bytes in total, each from 0 to 65535. The RGB, alpha and
/// CMYK channels sit side by side, and the struct does not convert between them.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal struct ColorComponents
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public ushort Red;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public ushort Green;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public ushort Blue;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public ushort Alpha;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public ushort Cyan;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public ushort Magenta;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public ushort Yellow;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public ushort Black;
}

/// <summary>
/// Pairs a BoundsRect with an IntSize; neither field is computed from the other.
/// </summary>
internal struct SizedBounds
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public BoundsRect Value;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public IntSize Target;
}

/// <summary>
/// A single-int record, which gives a distinct type for overloads and signatures while holding the
/// same data as an int.
/// </summary>
internal struct CountValue
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Count;
}

/// <summary>
/// Pairs a PackedPoint with an int Index; no range is enforced for Index.
/// </summary>
internal struct IndexedPoint
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public PackedPoint Node;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Index;
}

/// <summary>
/// Four independent sides with no Width or Height, unlike ItemRegion, so nothing needs to be kept
/// consistent between fields.
/// </summary>
internal struct EdgeInsets
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Left;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Top;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Right;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Bottom;
}

/// <summary>
/// A single-uint record; its default instance holds 0, like the other single-field wrappers below.
/// </summary>
internal struct UIntValue
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public uint Value;
}

internal struct LengthValue
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Length;
}

internal struct IntValue
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public int Value;
}
