/*
 * Value record pairing a string Name with an embedded HandlePair.
 */
using System.Diagnostics;

#nullable disable
internal struct NamedValue2
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public string Name;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public HandlePair Value;
}
