using System.Runtime.InteropServices;

namespace SYTAREX.UI.OS
{
    /// <summary>
    /// The SetWindowPos flags, by their winuser.h names.
    /// </summary>
    [Flags]
    public enum SWP_Flags : uint
    {
        SWP_NOSIZE = 0x0001,
        SWP_NOMOVE = 0x0002,
        SWP_NOZORDER = 0x0004,
        SWP_NOREDRAW = 0x0008,
        SWP_NOACTIVATE = 0x0010,
        SWP_FRAMECHANGED = 0x0020,
        SWP_SHOWWINDOW = 0x0040,
        SWP_HIDEWINDOW = 0x0080,
        SWP_NOCOPYBITS = 0x0100,
        SWP_NOOWNERZORDER = 0x0200,
        SWP_NOSENDCHANGING = 0x0400,
        SWP_DEFERERASE = 0x2000,
        SWP_ASYNCWINDOWPOS = 0x4000,
    }

    /// <summary>
    /// Visual-styles (uxtheme) calls. The "2" wrappers answer IntPtr.Zero where the theme API is
    /// missing (no uxtheme.dll, as under Mono), so callers fall back to ControlPaint.
    /// </summary>
    public static class Win32
    {
        [StructLayout(LayoutKind.Sequential)]
        public struct RECT
        {
            public int Left, Top, Right, Bottom;

            public RECT(int left, int top, int right, int bottom)
            {
                Left = left;
                Top = top;
                Right = right;
                Bottom = bottom;
            }

            public static explicit operator RECT(Rectangle rect) => new RECT(rect.Left, rect.Top, rect.Right, rect.Bottom);
        }

        [DllImport("uxtheme.dll", CharSet = CharSet.Unicode)]
        static extern IntPtr OpenThemeData(IntPtr hWnd, string classList);

        [DllImport("uxtheme.dll")]
        static extern int CloseThemeData(IntPtr hTheme);

        [DllImport("uxtheme.dll")]
        static extern int DrawThemeBackground(IntPtr hTheme, IntPtr hdc, int partId, int stateId, ref RECT rect, IntPtr clipRect);

        public static IntPtr OpenThemeData2(IntPtr hWnd, string classList)
        {
            try
            {
                return OpenThemeData(hWnd, classList);
            }
            catch (DllNotFoundException) { }
            catch (EntryPointNotFoundException) { }
            return IntPtr.Zero;
        }

        public static void CloseThemeData2(IntPtr hTheme) => CloseThemeData(hTheme);

        public static void DrawThemeBackground2(IntPtr hTheme, IntPtr hdc, int partId, int stateId, ref RECT rect) => DrawThemeBackground(hTheme, hdc, partId, stateId, ref rect, IntPtr.Zero);
    }
}

namespace SYTAREX.UI
{
    /// <summary>
    /// The translucent image that follows the cursor while dragging (comctl32 image-list drag).
    /// Without comctl32 (Mono) dragging works without the image.
    /// </summary>
    public static class DragImageHelper
    {
        [DllImport("comctl32.dll")]
        static extern IntPtr ImageList_Create(int cx, int cy, uint flags, int initial, int grow);
        [DllImport("comctl32.dll")]
        static extern bool ImageList_Destroy(IntPtr himl);
        [DllImport("comctl32.dll")]
        static extern int ImageList_Add(IntPtr himl, IntPtr hbmImage, IntPtr hbmMask);
        [DllImport("comctl32.dll")]
        static extern bool ImageList_BeginDrag(IntPtr himlTrack, int iTrack, int dxHotspot, int dyHotspot);
        [DllImport("comctl32.dll")]
        static extern bool ImageList_DragEnter(IntPtr hwndLock, int x, int y);
        [DllImport("comctl32.dll")]
        static extern bool ImageList_DragMove(int x, int y);
        [DllImport("comctl32.dll")]
        static extern void ImageList_EndDrag();

        const uint ILC_COLOR32 = 0x20;
        static IntPtr _imageList;
        static bool _unavailable;

        static void Call(Action action)
        {
            if (_unavailable)
                return;
            try
            {
                action();
            }
            catch (DllNotFoundException) { _unavailable = true; }
            catch (EntryPointNotFoundException) { _unavailable = true; }
        }

        public static void BeginDrag(Bitmap image, int xHotspot, int yHotspot) => Call(() =>
        {
            EndDrag();
            _imageList = ImageList_Create(image.Width, image.Height, ILC_COLOR32, 1, 1);
            ImageList_Add(_imageList, image.GetHbitmap(), IntPtr.Zero);
            ImageList_BeginDrag(_imageList, 0, xHotspot, yHotspot);
        });

        public static void DragEnter(IntPtr hwnd, int x, int y) => Call(() => ImageList_DragEnter(hwnd, x, y));

        public static void DragMove() => Call(() => ImageList_DragMove(Cursor.Position.X, Cursor.Position.Y));

        public static void EndDrag() => Call(() =>
        {
            if (_imageList == IntPtr.Zero)
                return;
            ImageList_EndDrag();
            ImageList_Destroy(_imageList);
            _imageList = IntPtr.Zero;
        });
    }
}
