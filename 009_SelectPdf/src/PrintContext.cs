/*
 * Carries two device contexts, two GlyphBounds values and a CharRangeInfo. Sequential layout keeps
 * the fields in declaration order, so reordering them changes what is marshaled.
 */
using System;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential)]
internal sealed class PrintContext
{
    // -------------------------------------------
    // CLASS VARIABLES
    // -------------------------------------------

    // hdc values
    public IntPtr DeviceContext = IntPtr.Zero;
    public IntPtr hdcTarget = IntPtr.Zero;

    public GlyphBounds Bounds;

    public GlyphBounds rcPage;

    // character range
    public CharRangeInfo CharRange;
}
