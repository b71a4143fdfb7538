// Stands in for the Windows shell (Explorer) that loads the context-menu handlers of 017
// (PeldeNor.PdfEditorPlugin.dll) and 022 (PeldeNor.PdfConverterPlugin.dll). It registers the
// handler as regasm does (its ComRegisterFunction), finds it under
// HKCR\AllFileSystemObjects\shellex\ContextMenuHandlers as Explorer does, hands it the selected
// files as a CF_HDROP data object (IShellExtInit.Initialize), asks for its menu
// (IContextMenu.QueryContextMenu) and prints it, then invokes the command at the given offset
// (IContextMenu.InvokeCommand), or each command of the menu in turn, and prints the program the
// handler started, with its arguments.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Text;
using System.Threading;
using Microsoft.Win32;
using Win32;

namespace ShellDriver
{
    internal static class Program
    {
        private const uint IdCmdFirst = 1;
        private const uint MF_BYPOSITION = 0x400;

        [DllImport("user32.dll")]
        private static extern IntPtr CreatePopupMenu();

        [DllImport("user32.dll")]
        private static extern int GetMenuItemCount(IntPtr hMenu);

        [DllImport("user32.dll")]
        private static extern uint GetMenuItemID(IntPtr hMenu, int nPos);

        [DllImport("user32.dll", CharSet = CharSet.Unicode, EntryPoint = "GetMenuStringW")]
        private static extern int GetMenuString(IntPtr hMenu, uint uIDItem, StringBuilder lpString, int cchMax, uint flags);

        private static readonly HashSet<string> reported = new HashSet<string>();

        private static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: ShellDriver.exe <handler dll> <file or folder>... [--invoke <offset>|all] [--wait <seconds>]");
                return 2;
            }
            var files = new List<string>();
            string command = null;
            int waitSeconds = -1;
            for (int i = 1; i < args.Length; i++)
            {
                if (args[i] == "--invoke") command = args[++i];
                else if (args[i] == "--wait") waitSeconds = int.Parse(args[++i]);
                else files.Add(Path.GetFullPath(args[i]));
            }

            Type handlerType = RegisterHandler(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, args[0]));
            List<int> offsets;
            IContextMenu menu = ShowMenu(handlerType, files, true, out offsets);
            if (command == null) return 0;
            if (command != "all") return InvokeCommand(menu, int.Parse(command), waitSeconds);

            // Each command from a fresh right-click: a new handler, initialized and asked for its menu.
            int result = 0;
            foreach (int offset in offsets)
            {
                Console.Write("invoke {0}: ", offset);
                result |= InvokeCommand(ShowMenu(handlerType, files, false, out _), offset, waitSeconds);
            }
            return result;
        }

        /// <summary>
        /// Creates the handler, hands it the selection and asks for its menu: the offsets of its
        /// commands, printed with their texts as the menu shows them.
        /// </summary>
        private static IContextMenu ShowMenu(Type handlerType, List<string> files, bool print, out List<int> offsets)
        {
            object handler = Activator.CreateInstance(handlerType);
            ((IShellExtInit)handler).Initialize(IntPtr.Zero, Marshal.GetIUnknownForObject(new HDropDataObject(files)), IntPtr.Zero);

            IntPtr hMenu = CreatePopupMenu();
            int hr = ((IContextMenu)handler).QueryContextMenu(hMenu, 0, IdCmdFirst, 0x7FFF, (uint)CMF.CMF_NORMAL);
            if (print) Console.WriteLine("menu ({0} command ids), offset and text:", hr & 0xFFFF);
            offsets = new List<int>();
            for (int pos = 0; pos < GetMenuItemCount(hMenu); pos++)
            {
                var text = new StringBuilder(260);
                if (GetMenuString(hMenu, (uint)pos, text, text.Capacity, MF_BYPOSITION) == 0)
                {
                    if (print) Console.WriteLine("  ----");
                    continue;
                }
                offsets.Add((int)(GetMenuItemID(hMenu, pos) - IdCmdFirst));
                if (print) Console.WriteLine("  {0,3}  {1}", offsets.Last(), text);
            }
            return (IContextMenu)handler;
        }

        private static int InvokeCommand(IContextMenu menu, int offset, int waitSeconds)
        {
            var ici = new CMINVOKECOMMANDINFO { cbSize = (uint)Marshal.SizeOf(typeof(CMINVOKECOMMANDINFO)), verb = (IntPtr)offset, nShow = 1 };
            IntPtr pici = Marshal.AllocHGlobal((int)ici.cbSize);
            Marshal.StructureToPtr(ici, pici, false);
            menu.InvokeCommand(pici);
            return ReportStartedProgram(waitSeconds);
        }

        /// <summary>
        /// Calls each ComRegisterFunction of the DLL as regasm does, then finds the class whose
        /// CLSID the registration put under AllFileSystemObjects.
        /// </summary>
        private static Type RegisterHandler(string dll)
        {
            Type[] types = Assembly.LoadFrom(dll).GetExportedTypes();
            foreach (Type type in types)
                foreach (MethodInfo method in type.GetMethods(BindingFlags.Public | BindingFlags.Static))
                    if (method.IsDefined(typeof(ComRegisterFunctionAttribute), false))
                        method.Invoke(null, new object[] { type });

            using (RegistryKey handlers = Registry.ClassesRoot.OpenSubKey(@"AllFileSystemObjects\shellex\ContextMenuHandlers"))
            {
                foreach (string clsid in handlers.GetSubKeyNames())
                {
                    Type type = types.FirstOrDefault(t => t.GUID == new Guid(clsid));
                    if (type == null) continue;
                    using (RegistryKey key = handlers.OpenSubKey(clsid))
                        Console.WriteLine("context-menu handler of AllFileSystemObjects: {0} {1}", clsid, key.GetValue(null));
                    return type;
                }
            }
            throw new InvalidOperationException(dll + " registers no context-menu handler");
        }

        /// <summary>
        /// The handler starts its program and lets it go: it is found among this process's children
        /// (/proc/self/task/*/children) once it runs its .exe, within 5 s, and waited for (ended after waitSeconds, if
        /// given).
        /// </summary>
        private static int ReportStartedProgram(int waitSeconds)
        {
            for (int tries = 0; tries < 250; tries++, Thread.Sleep(20))
            {
                foreach (string task in Directory.GetDirectories("/proc/self/task"))
                {
                    string[] children;
                    try
                    {
                        children = File.ReadAllText(task + "/children").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                    }
                    catch (IOException)
                    {
                        continue;
                    }
                    foreach (string pid in children)
                    {
                        string started;
                        try
                        {
                            started = File.ReadAllText("/proc/" + pid + "/cmdline");
                        }
                        catch (IOException)
                        {
                            continue;   // ended and reaped since the list was read (a program killed before)
                        }
                        if (started == File.ReadAllText("/proc/self/cmdline")) continue;   // forked, not yet run
                        string[] cmdline = started.TrimEnd('\0').Split('\0');
                        int exe = Array.FindIndex(cmdline, a => a.EndsWith(".exe", StringComparison.OrdinalIgnoreCase));
                        if (exe < 0 || !reported.Add(pid)) continue;
                        Console.WriteLine("started: " + Path.GetFileName(cmdline[exe]) + string.Concat(cmdline.Skip(exe + 1).Select(a => " \"" + a + "\"")));
                        Console.Out.Flush();
                        using (Process program = Process.GetProcessById(int.Parse(pid)))
                        {
                            if (waitSeconds < 0)
                                program.WaitForExit();
                            else if (!program.WaitForExit(waitSeconds * 1000))
                            {
                                program.Kill();
                                Console.WriteLine("still running after {0} s: ended", waitSeconds);
                            }
                        }
                        return 0;
                    }
                }
            }
            Console.WriteLine("nothing started");
            return 1;
        }
    }

    /// <summary>
    /// The selection as Explorer hands it over: a CF_HDROP medium in global memory, a DROPFILES
    /// header followed by the Unicode paths, each ended by a null, and a final null.
    /// </summary>
    internal class HDropDataObject : System.Runtime.InteropServices.ComTypes.IDataObject
    {
        private const int DropFilesSize = 20;
        private readonly List<string> files;

        public HDropDataObject(List<string> files)
        {
            this.files = files;
        }

        public void GetData(ref FORMATETC format, out STGMEDIUM medium)
        {
            byte[] names = Encoding.Unicode.GetBytes(string.Concat(files.Select(f => f + "\0")) + "\0");
            IntPtr hDrop = Marshal.AllocHGlobal(DropFilesSize + names.Length);
            Marshal.Copy(new byte[DropFilesSize], 0, hDrop, DropFilesSize);
            Marshal.WriteInt32(hDrop, 0, DropFilesSize);   // pFiles: where the names begin
            Marshal.WriteInt32(hDrop, 16, 1);              // fWide: Unicode names
            Marshal.Copy(names, 0, hDrop + DropFilesSize, names.Length);
            medium = new STGMEDIUM { tymed = TYMED.TYMED_HGLOBAL, unionmember = hDrop };
        }

        public void GetDataHere(ref FORMATETC format, ref STGMEDIUM medium) => throw new NotImplementedException();
        public int QueryGetData(ref FORMATETC format) => throw new NotImplementedException();
        public int GetCanonicalFormatEtc(ref FORMATETC formatIn, out FORMATETC formatOut) => throw new NotImplementedException();
        public void SetData(ref FORMATETC formatIn, ref STGMEDIUM medium, bool release) => throw new NotImplementedException();
        public IEnumFORMATETC EnumFormatEtc(DATADIR direction) => throw new NotImplementedException();
        public int DAdvise(ref FORMATETC pFormatetc, ADVF advf, IAdviseSink adviseSink, out int connection) => throw new NotImplementedException();
        public void DUnadvise(int connection) => throw new NotImplementedException();
        public int EnumDAdvise(out IEnumSTATDATA enumAdvise) => throw new NotImplementedException();
    }
}
