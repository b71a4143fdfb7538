/*
 * Value record nesting a NamedValue2 label inline with a HandlePair entry.
 */
using System.Diagnostics;

#nullable disable
internal struct LabeledEntry
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public NamedValue2 Label;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public HandlePair Entry;
}
