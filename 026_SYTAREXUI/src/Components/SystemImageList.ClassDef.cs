using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using System.IO;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace SYTAREX.UI.Components
{

    [ToolboxBitmap(@"P:\SYTAREX\Library\UI\Components\SystemImageList.toolbox.png")]
    public class SystemImageList : System.ComponentModel.Component
    {
        //Constants for use with the SHGetFileInfo() function.
        private const int FILE_ATTRIBUTE_DIRECTORY = 0x00000010;
        private const int FILE_ATTRIBUTE_NORMAL = 0x00000080;
        private const int MAX_PATH = 260; //MAX_PATH indicates the number of bytes to allocate for a string buffer.

        // Required designer variable.
        private System.ComponentModel.IContainer components = null;

        //Constants for use with the SHGetFileInfo() function.
        private const int SHGFI_ICON = 0x100;
        private const int SHGFI_SMALLICON = 0x1;
        private const int SHGFI_USEFILEATTRIBUTES = 0x000000010;

        private static Dictionary<string, Icon> _largeIcons = new Dictionary<string, Icon>();
        private static Dictionary<string, Icon> _smallIcons = new Dictionary<string, Icon>();

        //Provides access to system commands that ShellExecute provides plus commands such as a printing command.
        //The ability to configure the ShellExecute command lets you modify the context menu that appears in Windows Explorer.
        [DllImport("shell32.dll", CharSet=CharSet.Auto)]
        private static extern IntPtr ShellExecute(int hwnd, string lpOperation, string lpFile, string lpParameters, string lpDirectory, int nShowCmd);

        [DllImport("user32.dll")]
        [return: MarshalAs(UnmanagedType.Bool)]
        private static extern bool DestroyIcon(IntPtr hIcon);

        [DllImport("shell32.dll", CharSet = CharSet.Auto)]
        private static extern IntPtr SHGetFileInfo(string pszPath, int dwFileAttributes, out SHFILEINFO psfi, int cbFileInfo, int uFlags);


        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
        private struct SHFILEINFO
        {
            public IntPtr hIcon;            // out: icon

            public int iIcon;               // out: icon index

            public int dwAttributes;        // out: SFGAO_ flags

            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = MAX_PATH)]
            public string szDisplayName;    // out: display name (or path)

            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
            public string szTypeName;       // out: type name

        }


        public SystemImageList()
        {
            //This call is required by the Windows.Forms Component Designer.
            InitializeComponent();
            InitImageLists();
        }

        public SystemImageList(System.ComponentModel.IContainer container)
        {
            ///
            /// Required for Windows.Forms Class Composition Designer support
            ///
            container.Add(this);
            InitializeComponent();
            InitImageLists();
        }

        /// <summary>
        /// The FileInfo is built and dropped, so nothing is cached here; only a path FileInfo
        /// rejects, such as null or empty, has an effect, by throwing.
        /// </summary>
        public void CacheIcon(string FileName)
        {
            FileInfo f = new FileInfo(FileName);
        }

        /// <summary>
        /// Returns null when the shell finds no icon. The Icon owns a copy of the shell's handle,
        /// which is freed here, so disposing the Icon frees its own handle.
        /// </summary>
        public static Icon GetFileIcon(string path, bool isSmallImage, bool useFileType)
        {
            int fileIconProperty = SHGFI_ICON;
            if (isSmallImage)
            {
                fileIconProperty |= SHGFI_SMALLICON;
            }

            int fileTypeProperty = 0;
            if (useFileType)
            {
                // With this flag the shell uses the attribute below instead of opening the path,
                // so a bare extension like ".txt" works and the file need not exist.
                fileIconProperty |= SHGFI_USEFILEATTRIBUTES;

                // Only a path naming a real directory gets the folder icon; anything else is
                // treated as an ordinary file of that type.
                if (Directory.Exists(path))
                {
                    fileTypeProperty = FILE_ATTRIBUTE_DIRECTORY;
                }
                else
                {
                    fileTypeProperty = FILE_ATTRIBUTE_NORMAL;
                }
            }

            try
            {
                SHFILEINFO shfi = new SHFILEINFO();

                // A zero return means failure; the struct size must match the marshalled layout or
                // the shell writes past it.
                if ((SHGetFileInfo(path, fileTypeProperty, out shfi, Marshal.SizeOf(shfi), fileIconProperty).ToInt32() == 0))
                {
                    return null;
                }

                Icon icon = (Icon)Icon.FromHandle(shfi.hIcon).Clone();
                DestroyIcon(shfi.hIcon);
                return icon;
            }
            catch
            {
                return null;
            }
        }

        public static Icon GetLargeIcon(string fileName)
        {
            // The key becomes the extension with its dot, so "a.txt" and "b.txt" share ".txt". A
            // name with no dot stays whole and is cached under itself.
            if (fileName.Contains("."))
            {
                fileName = fileName.Substring(fileName.LastIndexOf("."));
            }

            // The static dictionary is shared by every instance and has no lock, so calls from two
            // threads at once can corrupt it.
            if (_largeIcons.ContainsKey(fileName))
            {
                return _largeIcons[fileName];
            }

            Icon icon = GetFileIcon(fileName, false, true);
            // A null result is stored as well, so a failed type is not asked for again until
            // Dispose clears the cache.
            _largeIcons.Add(fileName, icon);
            return icon;
        }

        public static Icon GetSmallIcon(string fileName)
        {
            if (fileName.Contains("."))
            {
                fileName = fileName.Substring(fileName.LastIndexOf("."));
            }

            if (_smallIcons.ContainsKey(fileName))
            {
                return _smallIcons[fileName];
            }

            Icon icon = GetFileIcon(fileName, true, true);
            _smallIcons.Add(fileName, icon);
            return icon;
        }

        public static string TempURLIconSmall(string fileName)
        {
            // The file name without its directory goes into the temp file name, so one PNG is kept
            // per name, not per type.
            string tempFile = Path.GetTempPath() + "SystemImageList." + Path.GetFileName(fileName) + ".png";
            // An existing file is reused unchanged, so a later change of the type's icon is not
            // picked up.
            if (!File.Exists(tempFile))
            {
                // This skips the cache, so each write gets a new icon. A null icon throws here.
                using (Icon icon = InternalGetSmallIcon(fileName))
                using (Bitmap bitmap = icon.ToBitmap())
                {
                    bitmap.Save(tempFile, ImageFormat.Png);
                }
            }

            return "<img src=\"" + tempFile + "\"/>";
        }

        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }

        private void InitImageLists()
        {
        }

        private static Icon InternalGetSmallIcon(string fileName)
        {
            return GetFileIcon(fileName, true, true);
        }

        /// <summary>
        /// The caches are static, so disposing any one instance disposes and clears the icons that
        /// every other instance and caller got back.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            if (disposing)
            {
                components?.Dispose();
            }

            // Entries may be null from failed lookups, hence the null-conditional call.
            foreach (Icon icon in _smallIcons.Values)
            {
                icon?.Dispose();
            }
            _smallIcons.Clear();

            foreach (Icon icon in _largeIcons.Values)
            {
                icon?.Dispose();
            }
            _largeIcons.Clear();
        }
    }


    /// <summary>
    /// Unlike SystemImageList this keeps no static cache; the ImageList it is given serves as the
    /// cache.
    /// </summary>
    public class SystemImageListLoader : System.ComponentModel.Component
    {
        //Constants for use with the SHGetFileInfo() function.
        private const int FILE_ATTRIBUTE_DIRECTORY = 0x00000010;
        private const int FILE_ATTRIBUTE_NORMAL = 0x00000080;
        private const int MAX_PATH = 260; //MAX_PATH indicates the number of bytes to allocate for a string buffer.

        //Constants for use with the SHGetFileInfo() function.
        private const int SHGFI_ICON = 0x100;
        private const int SHGFI_SMALLICON = 0x1;
        private const int SHGFI_USEFILEATTRIBUTES = 0x000000010;


        [DllImport("shell32.dll", CharSet = CharSet.Auto)]
        private static extern IntPtr ShellExecute(int hwnd, string lpOperation, string lpFile, string lpParameters, string lpDirectory, int nShowCmd);

        [DllImport("user32.dll")]
        [return: MarshalAs(UnmanagedType.Bool)]
        private static extern bool DestroyIcon(IntPtr hIcon);

        [DllImport("shell32.dll", CharSet = CharSet.Auto)]
        private static extern IntPtr SHGetFileInfo(string pszPath, int dwFileAttributes, out SHFILEINFO psfi, int cbFileInfo, int uFlags);


        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
        private struct SHFILEINFO
        {
            public IntPtr hIcon;            // out: icon

            public int iIcon;               // out: icon index

            public int dwAttributes;        // out: SFGAO_ flags

            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = MAX_PATH)]
            public string szDisplayName;    // out: display name (or path)

            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
            public string szTypeName;       // out: type name

        }



        public ImageList ImageList { get; set; }

        /// <summary>
        /// Same lookup as SystemImageList.GetFileIcon but with no try/catch, so marshalling errors
        /// reach the caller.
        /// </summary>
        public static Icon GetFileIcon(string path, bool isSmallImage, bool useFileType)
        {
            int fileIconProperty = SHGFI_ICON;
            if (isSmallImage)
            {
                fileIconProperty |= SHGFI_SMALLICON;
            }

            int fileTypeProperty = 0;
            if (useFileType)
            {
                fileIconProperty |= SHGFI_USEFILEATTRIBUTES;

                if (Directory.Exists(path))
                {
                    fileTypeProperty = FILE_ATTRIBUTE_DIRECTORY;
                }
                else
                {
                    fileTypeProperty = FILE_ATTRIBUTE_NORMAL;
                }
            }


            SHFILEINFO shfi = new SHFILEINFO();

            if ((SHGetFileInfo(path, fileTypeProperty, out shfi, Marshal.SizeOf(shfi), fileIconProperty).ToInt32() == 0))
            {
                return null;
            }


            Icon icon = (Icon)Icon.FromHandle(shfi.hIcon).Clone();
            DestroyIcon(shfi.hIcon);
            return icon;
        }
        public static Icon GetLargeIcon(string fileName)
        {
            return GetFileIcon(fileName, false, true);
        }
        public static Icon GetSmallIcon(string fileName)
        {
            return GetFileIcon(fileName, true, true);
        }

        public string ImageKey(string FileType)
        {
            // The key is the lower-cased extension with its dot, e.g. "Report.PDF" gives ".pdf"; a
            // name with no extension gives an empty key that every such name shares.
            string key = new FileInfo(FileType).Extension.ToLower();
            // ImageList must be set before this is called.
            if (!ImageList.Images.ContainsKey(key))
            {
                // Only an exact 16x16 list takes small icons; every other size takes the large
                // ones and lets the ImageList scale them.
                if (ImageList.ImageSize == new Size(16, 16))
                    ImageList.Images.Add(key, GetSmallIcon(key));
                else
                    ImageList.Images.Add(key, GetLargeIcon(key));
            }

            return key;
        }

        public SystemImageListLoader()
        {
            //This call is required by the Windows.Forms Component Designer.
            InitializeComponent();
        }

        public SystemImageListLoader(System.ComponentModel.IContainer container)
        {
            ///
            /// Required for Windows.Forms Class Composition Designer support
            ///
            container.Add(this);
            InitializeComponent();
        }

        private void InitializeComponent()
        {
        }
    }
}
