using System;
using Microsoft.Win32;

namespace Win32
{
    /// <summary>
    /// Registers a context-menu handler for a file type (an extension's ProgID or a class such as
    /// AllFileSystemObjects): HKCR\&lt;fileType&gt;\shellex\ContextMenuHandlers\{clsid}, whose default
    /// value is the handler's name. COM registration of the class itself (CLSID\…\InprocServer32)
    /// is regasm's.
    /// </summary>
    public static class ShellExtReg
    {
        private static string HandlerKeyPath(Guid clsid, string fileType)
        {
            return fileType + @"\shellex\ContextMenuHandlers\" + clsid.ToString("B");
        }

        public static void RegisterShellExtContextMenuHandler(Guid clsid, string fileType, string friendlyName)
        {
            using (RegistryKey key = Registry.ClassesRoot.CreateSubKey(HandlerKeyPath(clsid, fileType)))
            {
                key.SetValue(null, friendlyName);
            }
        }

        public static void UnregisterShellExtContextMenuHandler(Guid clsid, string fileType)
        {
            Registry.ClassesRoot.DeleteSubKeyTree(HandlerKeyPath(clsid, fileType), false);
        }
    }
}
