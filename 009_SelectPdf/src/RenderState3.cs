/*
 * Value record of grid dimensions, padding and border width, integer alpha, gamma, flags and
 * version fields, three shift fields and a seed, plus embedded BoundsRect and AffineMatrix values.
 * Every field is hidden from debugger variable windows, and a default instance holds zero in every
 * int field.
 */
using System;
using System.Diagnostics;

#nullable disable
internal struct RenderState3
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public BoundsRect Header;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Rows;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Columns;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int CellWidth;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int CellHeight;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int PaddingX;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int PaddingY;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int BorderWidth;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public AffineMatrix Theme;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Alpha;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int RedShift;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int GreenShift;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int BlueShift;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Gamma;

  /// <summary>
  /// Seed is the only unsigned field, so it covers 0 to 4294967295 rather than the int range.
  /// </summary>
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public uint Seed;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int FlagsValue;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Version;
}
