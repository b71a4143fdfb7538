/*
 * Value record of integer dimensions, two 16-bit shorts, a FlagSet, an unsigned 32-bit color and
 * four padding values, all hidden from the debugger and copied by value.
 */
using System.Diagnostics;

#nullable disable
internal struct WindowPlacement
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Width;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Height;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Depth;

  /// <summary>
  /// Layer and Group are 16-bit, so they hold only -32768 to 32767.
  /// </summary>
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public short Layer;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public short Group;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public FlagSet Style;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public uint Color;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int PaddingLeft;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int PaddingTop;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int PaddingRight;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int PaddingBottom;
}
