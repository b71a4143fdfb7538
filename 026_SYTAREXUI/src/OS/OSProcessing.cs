/*
 * Defines sequential-layout structs for passing window geometry to and from native calls: a point,
 * a rectangle with unsigned edges, and a window-position record. The RECT properties derive
 * location, width and height from the four stored edges, and the setters rewrite those edges so
 * the size is kept.
 */
using System;
using System.Runtime.InteropServices;

namespace SYTAREX.UI.OS
{
    [StructLayout(LayoutKind.Sequential)]
    public struct POINT
    {
        public int x;
        public int y;

        public POINT(int x, int y)
        {
            this.x = x;
            this.y = y;
        }

        public POINT(System.Drawing.Point point)
        {
            this.x = point.X;
            this.y = point.Y;
        }
    }

    /// <summary>
    /// Edges are unsigned, so every derived value below comes from unsigned arithmetic on the
    /// stored edges.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct RECT
    {
        public uint left;
        public uint top;
        public uint right;
        public uint bottom;

        public POINT Location
        {
            set
            {
                // Moves the rectangle and keeps its size: with left=10, right=50 and value.x=30,
                // right becomes 50-(10-30)=70, and the width stays 40.
                this.right -= (this.left - (uint)value.x);
                this.bottom -= (this.top - (uint)value.y);
                this.left = (uint)value.x;
                this.top = (uint)value.y;
            }
            get { return new POINT((int)this.left, (int)this.top); }
        }

        public uint Width
        {
            // Keeps the left edge and moves only the right one. Height below does the same with
            // top and bottom.
            set { this.right = this.left + value; }
            get { return this.right - this.left; }
        }

        public uint Height
        {
            set { this.bottom = this.top + value; }
            get { return this.bottom - this.top; }
        }

        

        public override string ToString()
        {
            return this.left.ToString() + ":" + this.top.ToString() + ":" + this.right.ToString() + ":" + this.bottom.ToString();
        }
    }

    [StructLayout(LayoutKind.Sequential)] 
    public struct WINDOWPOS
    {
        public IntPtr hwnd;
        public IntPtr hwndAfter;
        public int x;
        public int y;
        public int cx;
        public int cy;
        public UInt32 flags;

        public override string ToString()
        {
            // The flags are cast to SWP_Flags, so the output shows flag names rather than a raw
            // number.
            return this.x.ToString() + ":" + this.y.ToString() +
                ":" + this.cx.ToString() + ":" + this.cy.ToString() +
                ":" + ((SWP_Flags)this.flags).ToString();
        }
    }
}
