/*
 * Value record of three int channel values, each zero in a default instance.
 */
using System.Diagnostics;

#nullable disable
internal struct ColorTriple
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Red;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Green;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Blue;
}
