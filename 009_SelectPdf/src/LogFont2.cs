/*
 * Font description with fixed sequential layout and Unicode strings, meant for marshalling to
 * native code; the weight defaults to FW_NORMAL.
 */
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
internal sealed class LogFont2 {
	public int lfHeight;
	public int lfWidth;
	public int lfEscapement;
	public int lfOrientation;
	public FontWeight lfWeight = FontWeight.FW_NORMAL;
	/// <summary>
	/// Each flag is marshalled as one byte rather than four.
	/// </summary>
	[MarshalAs(UnmanagedType.U1)]
	public bool lfItalic;
	[MarshalAs(UnmanagedType.U1)]
	public bool lfUnderline;
	[MarshalAs(UnmanagedType.U1)]
	public bool lfStrikeOut;
	public byte lfCharSet;
	public byte lfOutPrecision;
	public byte lfClipPrecision;
	public byte lfQuality;
	public byte lfPitchAndFamily;
	[MarshalAs(UnmanagedType.ByValTStr, SizeConst=32)]
	public string lfFaceName;
}
