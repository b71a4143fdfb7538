using System;
using System.Runtime.InteropServices;
using System.Text;

namespace Win32
{
    /// <summary>
    /// The shell hands a context-menu handler the selection (pDataObj, an IDataObject holding a
    /// CF_HDROP file list) before it asks for the menu.
    /// </summary>
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("000214e8-0000-0000-c000-000000000046")]
    public interface IShellExtInit
    {
        void Initialize(IntPtr pidlFolder, IntPtr pDataObj, IntPtr hKeyProgID);
    }

    /// <summary>
    /// QueryContextMenu inserts the items (ids idCmdFirst + offset) and returns the number of ids
    /// used; InvokeCommand gets the chosen offset (or a verb) in CMINVOKECOMMANDINFO.verb.
    /// </summary>
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("000214e4-0000-0000-c000-000000000046")]
    public interface IContextMenu
    {
        [PreserveSig]
        int QueryContextMenu(IntPtr hMenu, uint iMenu, uint idCmdFirst, uint idCmdLast, uint uFlags);

        void InvokeCommand(IntPtr pici);

        void GetCommandString(UIntPtr idCmd, uint uFlags, IntPtr pReserved, [MarshalAs(UnmanagedType.LPWStr)] StringBuilder pszName, uint cchMax);
    }

    public enum CLIPFORMAT : uint
    {
        CF_HDROP = 15
    }

    /// <summary>QueryContextMenu flags.</summary>
    [Flags]
    public enum CMF : uint
    {
        CMF_NORMAL = 0x00000000,
        CMF_DEFAULTONLY = 0x00000001
    }

    /// <summary>GetCommandString requests.</summary>
    public enum GCS : uint
    {
        GCS_VALIDATEA = 0x00000002,
        GCS_VERBW = 0x00000004,
        GCS_HELPTEXTW = 0x00000005,
        GCS_VALIDATEW = 0x00000006
    }

    /// <summary>CMINVOKECOMMANDINFO.fMask: CMIC_MASK_UNICODE says the EX fields hold the Unicode verb.</summary>
    [Flags]
    public enum CMIC : uint
    {
        CMIC_MASK_UNICODE = 0x00004000
    }

    /// <summary>Which MENUITEMINFO fields InsertMenuItem reads.</summary>
    [Flags]
    public enum MIIM : uint
    {
        MIIM_STATE = 0x00000001,
        MIIM_ID = 0x00000002,
        MIIM_TYPE = 0x00000010,
        MIIM_STRING = 0x00000040,
        MIIM_BITMAP = 0x00000080,
        MIIM_FTYPE = 0x00000100
    }

    [Flags]
    public enum MFT : uint
    {
        MFT_STRING = 0x00000000,
        MFT_SEPARATOR = 0x00000800
    }

    [Flags]
    public enum MFS : uint
    {
        MFS_ENABLED = 0x00000000
    }

    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    public struct MENUITEMINFO
    {
        public uint cbSize;
        public MIIM fMask;
        public MFT fType;
        public MFS fState;
        public uint wID;
        public IntPtr hSubMenu;
        public IntPtr hbmpChecked;
        public IntPtr hbmpUnchecked;
        public UIntPtr dwItemData;
        public string dwTypeData;
        public uint cch;
        public IntPtr hbmpItem;
    }

    /// <summary>
    /// The command the user chose: verb is either an ANSI verb string or, with a zero high word,
    /// the item's offset from idCmdFirst.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct CMINVOKECOMMANDINFO
    {
        public uint cbSize;
        public uint fMask;
        public IntPtr hwnd;
        public IntPtr verb;
        public IntPtr parameters;
        public IntPtr directory;
        public int nShow;
        public uint dwHotKey;
        public IntPtr hIcon;
    }

    /// <summary>CMINVOKECOMMANDINFO followed by the Unicode strings (verbW…).</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct CMINVOKECOMMANDINFOEX
    {
        public CMINVOKECOMMANDINFO info;
        public IntPtr title;
        public IntPtr verbW;
        public IntPtr parametersW;
        public IntPtr directoryW;
        public IntPtr titleW;
        public POINT ptInvoke;
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct POINT
    {
        public int X;
        public int Y;
    }
}
