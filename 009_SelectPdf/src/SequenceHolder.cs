/*
 * Value record wrapping one int Value, hidden from debugger views.
 */
using System.Diagnostics;

#nullable disable
internal struct SequenceHolder
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Value;
}
