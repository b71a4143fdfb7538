/*
 * Value record of an int row and column, both zero by default.
 */
using System.Diagnostics;

#nullable disable
internal struct GridCell
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Row;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Column;
}
