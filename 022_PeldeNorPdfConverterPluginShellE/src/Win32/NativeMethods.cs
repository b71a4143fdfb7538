using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Text;

namespace Win32
{
    public static class WinError
    {
        public const int E_FAIL = unchecked((int)0x80004005);
        public const int STRSAFE_E_INSUFFICIENT_BUFFER = unchecked((int)0x8007007A);
        public const uint SEVERITY_SUCCESS = 0;

        /// <summary>An HRESULT from its severity bit, facility and code.</summary>
        public static int MAKE_HRESULT(uint sev, uint fac, uint code)
        {
            return unchecked((int)((sev << 31) | (fac << 16) | code));
        }
    }

    public static class NativeMethods
    {
        [DllImport("user32.dll", CharSet = CharSet.Unicode, EntryPoint = "InsertMenuItemW", SetLastError = true)]
        [return: MarshalAs(UnmanagedType.Bool)]
        public static extern bool InsertMenuItem(IntPtr hMenu, uint uItem, [MarshalAs(UnmanagedType.Bool)] bool fByPosition, ref MENUITEMINFO mii);

        /// <summary>
        /// With iFile 0xFFFFFFFF the number of files in hDrop; else copies file iFile into pszFile
        /// (cch characters with the null) and returns its length, 0 on failure.
        /// </summary>
        [DllImport("shell32.dll", CharSet = CharSet.Unicode, EntryPoint = "DragQueryFileW")]
        public static extern uint DragQueryFile(IntPtr hDrop, uint iFile, StringBuilder pszFile, int cch);

        [DllImport("ole32.dll")]
        public static extern void ReleaseStgMedium(ref STGMEDIUM pmedium);

        [DllImport("gdi32.dll")]
        [return: MarshalAs(UnmanagedType.Bool)]
        public static extern bool DeleteObject(IntPtr hObject);

        public static int LowWord(int number)
        {
            return number & 0xFFFF;
        }

        public static int HighWord(int number)
        {
            return (number >> 16) & 0xFFFF;
        }
    }
}
