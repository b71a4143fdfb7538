/*
 * Holds one display state record whose fields sit in declaration order, so that order has to stay
 * fixed if the struct is marshalled to native code.
 */
using System.Runtime.InteropServices;

internal struct DisplayState2
{
    public int Width;
    public int Height;
    public int OffsetX;
    public int OffsetY;
    /// <summary>
    /// A bool with this attribute is marshalled as a 4-byte integer BOOL rather than a single byte,
    /// to match native integer flags.
    /// </summary>
    [MarshalAs(UnmanagedType.Bool)]
    public bool IsVisible;
    [MarshalAs(UnmanagedType.Bool)]
    public bool IsEnabled;
    [MarshalAs(UnmanagedType.Bool)]
    public bool IsFocused;
    [MarshalAs(UnmanagedType.Bool)]
    public bool IsLocked;
    [MarshalAs(UnmanagedType.Bool)]
    public bool IsDirty;
    [MarshalAs(UnmanagedType.Bool)]
    public bool IsHidden;
    public double Opacity;
    public double ScaleX;
    public double ScaleY;
    public double Rotation;
    public int MinX;
    public int MinY;
    public int MaxX;
    public int MaxY;
    public double Left;
    public double Top;
    public double Right;
    public double Bottom;
    [MarshalAs(UnmanagedType.Bool)]
    public bool IsSelected;
    [MarshalAs(UnmanagedType.Bool)]
    public bool IsActive;
}
