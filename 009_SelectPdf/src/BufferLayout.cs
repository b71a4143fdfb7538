/*
 * Value record with an int count and stride plus three IntPtr fields, whose width is 4 bytes in
 * 32-bit processes and 8 in 64-bit ones.
 */
using System;
using System.Diagnostics;

#nullable disable
internal struct BufferLayout
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Count;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public IntPtr BaseAddress;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Stride;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public IntPtr EndAddress;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public IntPtr Capacity;
}
