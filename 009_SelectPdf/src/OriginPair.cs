/*
 * Value record of two int origin coordinates, hidden from debugger views.
 */
using System.Diagnostics;

#nullable disable
internal struct OriginPair
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int OriginX;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int OriginY;
}
