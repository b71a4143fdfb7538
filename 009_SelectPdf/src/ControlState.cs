/*
 * Value record that groups a Kind code and an Index with several nested records. NamedValue2 and
 * LabeledEntry are structs, so they are stored inline and copied whenever a ControlState is
 * assigned. All fields are hidden from debugger variable windows, and a default instance has Kind
 * and Index at zero.
 */
using System;
using System.Diagnostics;

#nullable disable
internal struct ControlState
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Kind;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public HandlePair Title;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public NamedValue2 Source;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public HandlePair Caption;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public IntPair Header;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public IntPair Footer;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public HandlePair Tooltip;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public LabeledEntry Layout;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public HandlePair Hint;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public HandlePair Label;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Index;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public ItemList8 Items;
}
