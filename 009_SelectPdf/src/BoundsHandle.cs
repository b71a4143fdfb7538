/*
 * Value record embedding a WindowPlacement by value alongside a pointer-sized IntPtr handle.
 */
using System;
using System.Diagnostics;

#nullable disable
internal struct BoundsHandle
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public WindowPlacement Bounds;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public IntPtr Handle;
}
