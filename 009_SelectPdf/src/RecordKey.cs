/*
 * Value record wrapping one int Id, hidden from debugger views.
 */
using System.Diagnostics;

#nullable disable
internal struct RecordKey
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Id;
}
