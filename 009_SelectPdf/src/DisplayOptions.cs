/*
 * Plain value record of display and layout settings: integer sizes and offsets, on/off switches,
 * and float scale and opacity values. Every field carries DebuggerBrowsable Never, so debugger
 * variable windows show none of them. The struct has no constructor, so a default instance has
 * every int and float at zero and every bool false, and assignment copies all fields. C# structs
 * default to sequential layout, so the field order here sets the native layout whenever the record
 * is marshaled.
 */
using System.Diagnostics;
using System.Runtime.InteropServices;

#nullable disable
internal struct DisplayOptions
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int FrameWidth;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int FrameHeight;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int OffsetX;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int OffsetY;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Stride;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Depth;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Channels;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Quality;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Timeout;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int RetryCount;

  /// <summary>
  /// Marshaled as a 4-byte Win32 BOOL, which is also the default for bool fields, so the attribute
  /// states the native size explicitly; every bool below carries the same attribute.
  /// </summary>
  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool EnableCache;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool EnableLogging;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool ShowOverlay;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool AllowResize;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool UseVsync;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool Fullscreen;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool Transparent;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool Borderless;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool Resizable;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool Minimized;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool Maximized;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool DrawGrid;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool SnapToGrid;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool InvertAxis;

  /// <summary>
  /// The three floats carry no MarshalAs attribute and are 4-byte single-precision values; a
  /// default instance leaves ScaleX, ScaleY and Opacity at 0, not 1.
  /// </summary>
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public float ScaleX;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public float ScaleY;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public float Opacity;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool IsDirty;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool IsLocked;

  [MarshalAs(UnmanagedType.Bool)]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public bool IsVisible;

  /// <summary>
  /// The size limits are plain ints, and nothing in this struct keeps MinWidth at or below MaxWidth
  /// or MinHeight at or below MaxHeight.
  /// </summary>
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int MinWidth;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int MinHeight;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int MaxWidth;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int MaxHeight;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Dpi;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int ColorDepth;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int ZOrder;

  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public int Priority;
}
