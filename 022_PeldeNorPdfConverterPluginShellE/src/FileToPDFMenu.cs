/*
 * Implements an Explorer context menu handler, exposed to COM, that offers PDF actions on the
 * selected items and passes the chosen action to a separate process. The shell drives it in a
 * fixed order. Initialize reads the selected paths from the HDROP data object into selectedFiles
 * and sets the selection flags. QueryContextMenu uses those flags, plus the registry settings read
 * in the constructor, to insert items and record each item's command offset in the IDM_ fields.
 * InvokeCommand maps a verb or offset back to an enActionType, and OnExecuteMenuCommand starts
 * PeldeNor.PdfProcess.exe from the assembly's folder with the quoted paths plus the action number;
 * Register, RegisterExtensions and Unregister manage the shell registration for the entries in
 * MyExts.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace PeldeNor.PdfConverterPlugin.ShellExtContextMenuHandler
{
    [Guid("3022F887-CCAD-48BD-B1DB-1AA3C6776D1A")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    public partial class FileToPDFMenu : IShellExtInit, IContextMenu
    {
        /// <summary>
        /// Started by OnExecuteMenuCommand; the constructor resolves it against the folder holding
        /// this assembly, so the executable is looked for beside the DLL.
        /// </summary>
        private const string AppName = "PeldeNor.PdfProcess.exe";

        // default values for context menu
        //--------------------------------
        private string menuQuickPdf = "";  // Instant 'TestSaveOutlookMessages.msg.pdf'
        /// <summary>
        /// Captions passed as dwTypeData in QueryContextMenu; menuQuickPdf and menuPdfToDocx are
        /// overwritten there from the templates below, while the others are used exactly as
        /// written.
        /// </summary>
        private string menuSaveToPdfAdvanced = "Save to Pdf (Advanced)...";
        private string menuCombineToOnePdf = "Combine to One Pdf";
        private string menuAppendToPdf = "Append to Pdf";
        private string menuEmailAsPdf = "Email as Pdf";
        private string menuPdfToDocx = "Convert to Word (*.docx)";
        private string menuPdfOutputSettings = "Pdf Output Settings...";

        /// <summary>
        /// QueryContextMenu replaces &lt;FileName&gt; with SelectedFileName. When that name is
        /// empty, the quick item shows this template unchanged, placeholder included, while the
        /// Word item keeps its earlier caption.
        /// </summary>
        private const string GENERATE_FILE_PDF = "Instant '<FileName>.pdf'";
        private const string GENERATE_FILE_DOCX = "Convert to Word '<FileName>.docx'";

        // verb + helptext in ansi and 2 versions of the string tables
        private string verbConvertToPDF = "openfiletopdf";
        /// <summary>
        /// Returned to the shell by GetCommandString for GCS_VERBW; InvokeCommand does not accept
        /// this name, it matches string verbs only against verbConvertToPDF, case-sensitively.
        /// </summary>
        private string verbCanonicalName = "OpenInFileToPDF";
        private string verbHelpText = "Open Files in FileToPDF";

        // optional settings
        private bool FeedFirstFileOnly = false;  // open only first (true) or all selected files (false)?
        private string LogFile = "FileToPDFDebug.log";   // Name of Verb Handler LogFile
        private bool LogActive = false;  // if true then debug information is added to LogFile
        private bool LogAppend = false;  // if true then new entries are added to the end; else the LogFile is overwritten

        // adding a '-' Separator before Menu Item
        private bool AddSeperator = false;

        // default icons without files
        //----------------------------
        private string bmpQuickPdf = "PDF";  // Name of Bitmap Resource in My.Resources
        /// <summary>
        /// Resource names looked up by GetPseudoTransparentBitmap; an empty name makes the
        /// constructor skip the lookup, leaving that item's handle at IntPtr.Zero and the item
        /// without a bitmap.
        /// </summary>
        private string bmpCombineToOnePdf = "merge";
        private string bmpSaveAsPdf = "SavePDF";
        private string bmpAppendToPdf = "AddPDF";
        private string bmpEmailAsPdf = "EmailPDF";
        private string bmpPdfOutputSettings = "SettingsPDF";
        private string bmpPdfToDocx = "word";

        // Get and Set Background color of context menu
        private Color oldBackColor = Color.Transparent;
        /// <summary>
        /// Null until the first GetPseudoTransparentBitmap call reads the default ContextMenuStrip
        /// back colour; that value is then cached here and reused for every later icon.
        /// </summary>
        private Color? newBackColor = null;

        // internal propeties
        //-------------------
        // Name of ShellExtContextMenuHandler (FQDN)
        private string AsmHandlerName = "";
        // a collection of all selected files
        private List<string> selectedFiles = new List<string>();
        // name selected file when selecting only one item
        private string SelectedFileName;

        /// <summary>
        /// Selection flags written by Initialize and read by QueryContextMenu to decide which items
        /// appear; the PDF, ZIP, supported and folder flags are derived from a path only when
        /// exactly one item is selected.
        /// </summary>
        private bool blnIsSelectedFilePDF = false;
        private bool blnIsSelectedFileZIP = false;
        private bool blnIsSelectedFileSupported = true;
        private bool blnIsMultipleFilesSelected = false;
        private bool blnIsFolderSelected = false;
        /// <summary>
        /// Full path of the executable, built in the constructor; OnExecuteMenuCommand throws
        /// FileNotFoundException if it is empty.
        /// </summary>
        private string targetApp = "";

        // our context menu to display
        //----------------------------
        IntPtr menuQuickPdf_Ptr = IntPtr.Zero;
        /// <summary>
        /// GDI bitmap handles created once per instance in the constructor and handed to the menu
        /// through hbmpItem; they stay alive across every QueryContextMenu call and are deleted
        /// only by the finalizer.
        /// </summary>
        IntPtr menuSaveToPdfAdvanced_Ptr = IntPtr.Zero;
        IntPtr menuCombineToOnePdf_Ptr = IntPtr.Zero;
        IntPtr menuAppendToPdf_Ptr = IntPtr.Zero;
        IntPtr menuEmailAsPdf_Ptr = IntPtr.Zero;
        IntPtr menuPdfOutputSettings_Ptr = IntPtr.Zero;
        IntPtr menuPdfToDocx_Ptr = IntPtr.Zero;

        /// <summary>
        /// Offsets from idCmdFirst, assigned in QueryContextMenu as items are added and compared
        /// with the low word of the verb in InvokeCommand. A field whose item was not added keeps
        /// its earlier value, initially 0, which equals IDM_DISPLAY_CONVERT; InvokeCommand tests
        /// that one first, so offset 0 always selects Save to Pdf (Advanced).
        /// </summary>
        uint IDM_DISPLAY_QUICK;
        uint IDM_DISPLAY_CONVERT = 0;
        uint IDM_DISPLAY_COMBINE;
        uint IDM_DISPLAY_APPEND;
        uint IDM_DISPLAY_EMAIL;
        uint IDM_DISPLAY_SETTINGS;
        uint IDM_DISPLAY_PDF_TO_DOCX;

        /// <summary>
        /// Registry-backed switches loaded in the constructor; a nonzero value shows the quick,
        /// append or email item and also decides whether its bitmap is created at all.
        /// </summary>
        private int intShowContextMenuQuickPDF = 1;
        private int intShowContextMenuAppendPDF = 1;
        private int intShowContextMenuEmailPDF = 1;
        /// <summary>
        /// intZIPChoice and intZipFileToPDFSubfolder only shape the quick item caption when a
        /// single ZIP file is selected; intEmbedUnsupportedFilesInOriginalFormat feeds
        /// IsEmbedOptionEnabled.
        /// </summary>
        private int intZIPChoice = 1;
        public int intZipFileToPDFSubfolder = 0;
        public int intEmbedUnsupportedFilesInOriginalFormat = 1;
        /// <summary>
        /// intNamingScheme selects the case in GetFormattedFileName, and DateFormatToUse is the
        /// pattern text that method inserts into the name.
        /// </summary>
        private int intNamingScheme = 0;
         private string DateFormatToUse = "";


        // array of supported extensions
        private static string[] MyExts = new[] { "AllFileSystemObjects" };

        /// <summary>
        /// Reads each setting through mRegistry with the default shown, then builds the icon
        /// bitmaps once so every QueryContextMenu call reuses the same handles. The append, email
        /// and quick bitmaps are built only when their menu item is switched on.
        /// </summary>
        public FileToPDFMenu()
        {

            string targetDir = Path.GetDirectoryName(Assembly.GetAssembly(GetType()).Location);
            targetApp = mFileHandling.fncClearEndSlash(targetDir) + Path.DirectorySeparatorChar + AppName;

            // Conversions.ToInteger parses the stored text, so a stored value that is not numeric
            // makes the constructor throw.
            intShowContextMenuQuickPDF = Conversions.ToInteger(mRegistry.ReadSettingFromRegistry("", "intShowContextMenuQuickPDF", "1"));
            intShowContextMenuAppendPDF = Conversions.ToInteger(mRegistry.ReadSettingFromRegistry("", "intShowContextMenuAppendPDF", "1"));
            intShowContextMenuEmailPDF = Conversions.ToInteger(mRegistry.ReadSettingFromRegistry("", "intShowContextMenuEmailPDF", "1"));
            intZIPChoice = Conversions.ToInteger(mRegistry.ReadSettingFromRegistry("", "intZIPChoice", "1"));
            intZipFileToPDFSubfolder = Conversions.ToInteger(mRegistry.ReadSettingFromRegistry("", "intZipFileToPDFSubfolder", "0"));
            intEmbedUnsupportedFilesInOriginalFormat = Conversions.ToInteger(mRegistry.ReadSettingFromRegistry("", "intEmbedUnsupportedFilesInOriginalFormat", "1"));
            intNamingScheme = Conversions.ToInteger(mRegistry.ReadSettingFromRegistry("", "intNamingScheme", "0"));
            DateFormatToUse = mRegistry.ReadSettingFromRegistry("", "DateFormatToUse", "yyyy-MM-dd-HH-mm-ss");



            // prepare context menu files ONCE
            if (!string.IsNullOrEmpty(bmpSaveAsPdf))
            {
                menuSaveToPdfAdvanced_Ptr = GetPseudoTransparentBitmap(bmpSaveAsPdf);
            }
            if (!string.IsNullOrEmpty(bmpCombineToOnePdf))
            {
                menuCombineToOnePdf_Ptr = GetPseudoTransparentBitmap(bmpCombineToOnePdf);
            }
            if (!string.IsNullOrEmpty(bmpPdfOutputSettings))
            {
                menuPdfOutputSettings_Ptr = GetPseudoTransparentBitmap(bmpPdfOutputSettings);
            }
            if (!string.IsNullOrEmpty(bmpPdfToDocx))
            {
                menuPdfToDocx_Ptr = GetPseudoTransparentBitmap(bmpPdfToDocx);
            }

            if (intShowContextMenuAppendPDF != 0 && !string.IsNullOrEmpty(bmpAppendToPdf))
            {
                menuAppendToPdf_Ptr = GetPseudoTransparentBitmap(bmpAppendToPdf);
            }

            if (intShowContextMenuEmailPDF != 0 && !string.IsNullOrEmpty(bmpEmailAsPdf))
            {
                menuEmailAsPdf_Ptr = GetPseudoTransparentBitmap(bmpEmailAsPdf);
            }

            if (intShowContextMenuQuickPDF != 0 && !string.IsNullOrEmpty(bmpQuickPdf))
            {
                menuQuickPdf_Ptr = GetPseudoTransparentBitmap(bmpQuickPdf);
            }
        }

        /// <summary>
        /// This loads the named bitmap resource and recolours every pixel that exactly matches
        /// oldBackColor to the context menu's back colour, so the icon blends into the menu, and
        /// returns it as a GDI bitmap handle; the Bitmap itself is disposed.
        /// </summary>
        private IntPtr GetPseudoTransparentBitmap(string strIcon)
        {



            // The resource is cast straight to Bitmap and its pixels are changed in place; the
            // object is disposed below once GetHbitmap has made a separate GDI copy.
            Bitmap bmp = (Bitmap)PeldeNor.PdfConverterPlugin.My.Resources.Resources.ResourceManager.GetObject(strIcon);
            if (newBackColor == null)
            {
                // A throwaway ContextMenuStrip is created only to read its default BackColor, then
                // disposed at once.
                var oMenu = new ContextMenuStrip();
                newBackColor = oMenu.BackColor;
                oMenu.Dispose();
            }

            // we replace the old color with the back color of the context menu
            int old = oldBackColor.ToArgb();
            for (int i = 0, loopTo = bmp.Width - 1; i <= loopTo; i++)
            {
                for (int j = 0, loopTo1 = bmp.Height - 1; j <= loopTo1; j++)
                {
                    // The comparison uses the full ARGB value, alpha included, so only pixels
                    // exactly equal to oldBackColor are replaced and near matches keep their
                    // colour.
                    if (bmp.GetPixel(i, j).ToArgb() == old)
                        bmp.SetPixel(i, j, (Color)newBackColor);
                }
            }

            // The returned HBITMAP belongs to the caller and must be freed with DeleteObject,
            // which the finalizer does; disposing the Bitmap does not release it.
            IntPtr hBitmap = bmp.GetHbitmap();
            bmp.Dispose();
            return hBitmap;
        }


        /// <summary>
        /// Runs when the instance is garbage-collected and deletes each nonzero bitmap handle;
        /// handles left at IntPtr.Zero because an item was switched off are skipped.
        /// </summary>
        ~FileToPDFMenu()
        {
            foreach (IntPtr h in new[] { menuQuickPdf_Ptr, menuSaveToPdfAdvanced_Ptr, menuCombineToOnePdf_Ptr, menuAppendToPdf_Ptr, menuEmailAsPdf_Ptr, menuPdfOutputSettings_Ptr, menuPdfToDocx_Ptr })
            {
                if (h != IntPtr.Zero)
                    NativeMethods.DeleteObject(h);
            }
        }

        /// <summary>
        /// Doubles trailing backslashes so the closing quote that follows stays a quote.
        /// </summary>
        private static string DoubleEndSlash(string arg) => arg + new string('\\', arg.Length - arg.TrimEnd('\\').Length);

        /// <summary>
        /// Builds one command line and starts targetApp with the executable's own folder as working
        /// directory. The action number is appended to selectedFiles, so the receiver reads the
        /// paths first and the action last. Example: C:\a.txt and C:\b\ with PdfCombine give
        /// "C:\a.txt"  "C:\b\\"  "3" , where DoubleEndSlash has doubled the trailing backslash.
        /// </summary>
        private void OnExecuteMenuCommand(enActionType intActionType, IntPtr hWnd)
          {
            // IContextMenu option clicked. Open all selected files in FileToPDF window.

            // execute for my program; fetch the ExeName associated with the menu
            string strCmdLine = "";
            string q1 = "\"";

            if (string.IsNullOrEmpty(targetApp))
                throw new FileNotFoundException("cannot find targetApp", targetApp);

            // With an empty selection no action number is added and the block below is skipped, so
            // no process is started.
            if (selectedFiles.Count > 0)
                selectedFiles.Add(Conversions.ToString((int)intActionType));

            if (selectedFiles.Count > 0)
            {
                // With FeedFirstFileOnly only selectedFiles[0] is passed, so the action number
                // appended last is not part of the command line.
                if (FeedFirstFileOnly)
                // just the first selected file to targetApp
                {
                    strCmdLine = string.Format(" {0}{1}{0} ", q1, DoubleEndSlash(selectedFiles[0]));
                }
                else
                // all selected files to targetApp
                {
                    // Each path is wrapped in quotes and padded with spaces, so a path containing
                    // spaces stays a single argument.
                    for (int i = 0, loopTo = selectedFiles.Count - 1; i <= loopTo; i++)
                        strCmdLine += string.Format(" {0}{1}{0} ", q1, DoubleEndSlash(selectedFiles[i]));
                }
                var psi = new System.Diagnostics.ProcessStartInfo(targetApp);
                try
                {
                    psi.Arguments = strCmdLine;
                    psi.WorkingDirectory = Path.GetDirectoryName(targetApp);
                    System.Diagnostics.Process.Start(psi);
                }
                catch (Exception ex)
                {
                    // A failure to start the process is recorded in the VB project error state and
                    // cleared at once, so no exception reaches the shell.
                    ProjectData.SetProjectError(ex);
                    // silently catch any error and continue
                    ProjectData.ClearProjectError();
                }
            }
        }


        /// <summary>
        /// Returns the shared MyExts array itself rather than a copy, so a caller that changes it
        /// also changes what Register and Unregister use.
        /// </summary>
        public static string[] GetExtensions()
        {
            return MyExts;
        }

        /// <summary>
        /// Called during COM registration with the class type. It registers the handler under the
        /// GUID of T for every entry in MyExts, using a name of the form
        /// AssemblyName.Namespace.ClassName Class; any error is printed to the console and rethrown
        /// so registration fails.
        /// </summary>
        [ComRegisterFunction()]
        public static void Register(Type T)
        {
            try
            {
                string AsmHandlerName = string.Format("{0}.{1}.{2} Class", T.Assembly.GetName().Name, T.Namespace, T.Name);

                foreach (string ext in MyExts)
                {
                    ShellExtReg.RegisterShellExtContextMenuHandler(T.GUID, ext, AsmHandlerName);
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Console.WriteLine(ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Existing registrations are removed first. After that, only requested extensions that are
        /// also listed in MyExts are registered, compared without regard to case.
        /// </summary>
        public static void RegisterExtensions(Type T, string[] exts)
        {
            string e = "";

            // prepare registry
            Unregister(T);

            try
            {
                string AsmHandlerName = string.Format("{0}.{1}.{2} Class", T.Assembly.GetName().Name, T.Namespace, T.Name);

                foreach (string ext in exts)
                {
                    // The match yields the MyExts spelling, so "allfilesystemobjects" registers as
                    // AllFileSystemObjects, while ".txt" gives null and is skipped.
                    e = MyExts.FirstOrDefault(x => string.Equals(x, ext, StringComparison.OrdinalIgnoreCase));

                    if (e != null)
                        ShellExtReg.RegisterShellExtContextMenuHandler(T.GUID, e, AsmHandlerName);
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Console.WriteLine(ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Removes the registration for every entry in MyExts under the GUID of t; errors are
        /// printed and rethrown, and RegisterExtensions calls this outside its own try block.
        /// </summary>
        [ComUnregisterFunction()]
        public static void Unregister(Type t)
        {
            try
            {
                foreach (var ext in MyExts)
                    ShellExtReg.UnregisterShellExtContextMenuHandler(t.GUID, ext);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Console.WriteLine(ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Called by the shell before QueryContextMenu. It replaces selectedFiles with the paths
        /// from the data object, in the order the drop list holds them, and sets the selection
        /// flags. A null data object, a missing HDROP or an empty list throws, so the handler
        /// reports failure to the shell.
        /// </summary>
        public void Initialize(IntPtr pidlFolder, IntPtr pDataObj, IntPtr hKeyProgID)
        {

            if (pDataObj == IntPtr.Zero)
                throw new ArgumentException();
            selectedFiles = new List<string>();



            // Standard clipboard format number for a file drop list, requested as an HGLOBAL with
            // the content aspect and lindex -1, which means all items.
            const short CF_HDROP = 15;
            var fe = default(System.Runtime.InteropServices.ComTypes.FORMATETC);
            fe.cfFormat = CF_HDROP;
            fe.ptd = IntPtr.Zero;
            fe.dwAspect = System.Runtime.InteropServices.ComTypes.DVASPECT.DVASPECT_CONTENT;
            fe.lindex = -1;
            fe.tymed = System.Runtime.InteropServices.ComTypes.TYMED.TYMED_HGLOBAL;

            var stm = default(System.Runtime.InteropServices.ComTypes.STGMEDIUM);

            // The pDataObj pointer contains the objects being acted upon. In this 
            // example, we get an HDROP handle for enumerating the selected files and 
            // folders.
            var dataObject = (System.Runtime.InteropServices.ComTypes.IDataObject)Marshal.GetObjectForIUnknown(pDataObj);
            // GetData fills stm; the finally block below releases it with ReleaseStgMedium whether
            // enumeration succeeds or throws.
            dataObject.GetData(ref fe, out stm);

            try
            {
                // Get an HDROP handle.
                IntPtr hDrop = stm.unionmember;
                if (hDrop == IntPtr.Zero)
                    throw new ArgumentException();
                // Determine how many files are involved in this operation.
                uint nFiles = NativeMethods.DragQueryFile(hDrop, 0xFFFFFFFFu, null, 0);
                // DragQueryFile with index 0xFFFFFFFF returns the number of dropped items instead
                // of copying a name; zero items is treated as failure.
                if (nFiles > 0)
                {
                    // Reset before enumeration so values left by an earlier Initialize on the same
                    // instance do not carry into the new selection; with several items they keep
                    // these values.
                    SelectedFileName = "";
                    blnIsFolderSelected = false;
                    blnIsSelectedFilePDF = false;
                    blnIsSelectedFileSupported = true;
                    // Enumerate the selected files and folders.
                    for (uint i = 0, loopTo = nFiles - 1u; i <= loopTo; i++)
                    {
                        // 260 characters is the classic MAX_PATH buffer size; DragQueryFile
                        // returns 0 copied characters on failure, which is turned into an E_FAIL
                        // exception.
                        var sb = new StringBuilder(260);
                        if (NativeMethods.DragQueryFile(hDrop, i, sb, sb.Capacity) == 0u)
                            Marshal.ThrowExceptionForHR(WinError.E_FAIL);
                        string path = sb.ToString();

                        // SelectedFileName and the file-type flags are derived only when exactly
                        // one item is selected; with several items only blnIsMultipleFilesSelected
                        // is set.
                        if (nFiles == 1u)
                        {
                            blnIsMultipleFilesSelected = false;

                            SelectedFileName = GetFormattedFileName(path);

                            blnIsSelectedFilePDF = mFileExtension.IsPdfFile(path);
                            blnIsSelectedFileZIP = mWordAutomation.IsZipFile(path);
                            // File supported?
                            // We enable EmbedUnsupportedFilesInOriginalFormat only, if the fileformat is not banned
                            // This is not so clear to the user, that is why we disable to option for banned filetypes
                            blnIsSelectedFileSupported = mFileExtension.IsSupportedSourceFileFormat(path) | IsEmbedOptionEnabled(path);
                            // Folder?
                            blnIsFolderSelected = My.MyProject.Computer.FileSystem.DirectoryExists(path);
                        }
                        else
                            blnIsMultipleFilesSelected = true;
                        // Every path is kept, folders included, and OnExecuteMenuCommand later
                        // passes them on unchanged.
                        selectedFiles.Add(path);
                    }
                }
                else
                {
                    Marshal.ThrowExceptionForHR(WinError.E_FAIL);
                }
            }

            finally
            {
                // Releases the medium obtained from GetData, freeing the HDROP after all names
                // have been copied into managed strings.
                NativeMethods.ReleaseStgMedium(ref stm);
            }
        }
        /// <summary>
        /// Initialize combines this with IsSupportedSourceFileFormat using the non-short-circuit |,
        /// so a file counts as supported when its format is supported, or when embedding is
        /// switched on and IsBannedFileExtension returns false.
        /// </summary>
        private bool IsEmbedOptionEnabled(string strFile)
        {
            bool result = false;
            if (mFileExtension.IsBannedFileExtension(strFile))
                result = false;
            else
                result = intEmbedUnsupportedFilesInOriginalFormat != 0;
            return result;
        }

        /// <summary>
        /// Builds the name used in the quick and Word captions according to intNamingScheme;
        /// DateFormatToUse is inserted as pattern text, not as a formatted date. Example:
        /// report.docx with scheme 1 gives report.docx, and with scheme 2 and the default pattern
        /// it gives report_yyyy-MM-dd-HH-mm-ss. A scheme outside 0 to 5 returns an empty string,
        /// which QueryContextMenu treats as having no name.
        /// </summary>
        private string GetFormattedFileName(string strSourceFile)
        {
            string strConvertedFile = "";
            string strFileNameWithoutExtension = "";
            string strExtensionWithoutDot = "";

            strFileNameWithoutExtension = mFileHandling.GetFileNameWithoutExtension(strSourceFile);
            strExtensionWithoutDot = mFileHandling.GetExtensionNameWithoutDotFromFileName(strSourceFile);

            switch (intNamingScheme)
            {
                case 0: // "Prefix <File-Name>"
                    {
                        strConvertedFile = strFileNameWithoutExtension;
                        break;
                    }
                case 1: // "Prefix <File-Name.Extension>"
                    {
                        // A file without an extension yields the bare name, so no trailing dot is
                        // added.
                        if (Operators.CompareString(strExtensionWithoutDot, "", false) != 0)
                            strConvertedFile = strFileNameWithoutExtension + "." + strExtensionWithoutDot;
                        else
                            strConvertedFile = strFileNameWithoutExtension;

                        break;
                    }
                case 2: // "Prefix <File-Name>-Suffix<DateTime>"
                case 3: // "Prefix <File-Name>-Suffix<DateTime>.pdf"
                    {
                        strConvertedFile = strFileNameWithoutExtension + "" + "_" + DateFormatToUse;
                        break;
                    }
                case 4: // "Prefix <DateTime>-Suffix<File-Name>"
                case 5: // "Prefix <DateTime>-Suffix<File-Name>.pdf"
                    {
                        strConvertedFile = DateFormatToUse + "" + "_" + strFileNameWithoutExtension;
                        break;
                    }
            }
            return strConvertedFile;
        }

        /// <summary>
        /// Every item is inserted by position at iMenu, so each new insertion lands above the
        /// earlier ones and the menu shows them in reverse: top separator, quick, combine, save
        /// advanced, append, email, Word, settings, bottom separator. Each command ID is idCmdFirst
        /// plus the item's offset, and the returned HRESULT tells the shell how many offsets were
        /// used.
        /// </summary>
        public int QueryContextMenu(IntPtr hMenu, uint iMenu, uint idCmdFirst, uint idCmdLast, uint uFlags)
        {
            int res;
            if ((1u & uFlags) != 0)  // CMF_DEFAULTONLY - if value of uFlags is '0x0001' (context is in 'drag' mode)
            {
                // For drag-and-drop operations, Explorer calls the
                // handler's IContextMenu::QueryContextMenu method to 
                // retrieve the context menu that it displays. The CMF_DEFAULTONLY 
                // flag is set in the uFlags parameter when a drag operation 
                // is in process. According to the documentation, the handler 
                // should not add any menu items to the menu in this case. 
                // The FileCount menu Item was breaking the drag feature because 
                // Explorer was expecting that the menu was being customized and 
                // when it tried to drop the files it crashed 
                res = WinError.MAKE_HRESULT(WinError.SEVERITY_SUCCESS, 0, 0);
            }
            else
            {
                uint iPos = 0u;
                MENUITEMINFO mii;

                // display menu separator
                mii = new MENUITEMINFO
                {
                    cbSize = Convert.ToUInt32(Marshal.SizeOf(typeof(MENUITEMINFO))),
                    fMask = MIIM.MIIM_TYPE,
                    fType = MFT.MFT_SEPARATOR
                };

                // An insertion failure returns the HRESULT of the last Win32 error at once,
                // leaving any items already inserted in the menu.
                if (!NativeMethods.InsertMenuItem(hMenu, iMenu, true, ref mii))
                    return Marshal.GetHRForLastWin32Error();
                // The separator has no command ID but advances the count past offset 0, which
                // stays reserved for Save to Pdf (Advanced); settings therefore takes offset 1.
                iPos += 1u;

                // Use either InsertMenu or InsertMenuItem to add menu items.

                IDM_DISPLAY_SETTINGS = iPos;

                mii = new MENUITEMINFO
                {
                    cbSize = Convert.ToUInt32(Marshal.SizeOf(typeof(MENUITEMINFO))),
                    fMask = MIIM.MIIM_STATE | MIIM.MIIM_ID | MIIM.MIIM_STRING | MIIM.MIIM_BITMAP | MIIM.MIIM_FTYPE,
                    wID = idCmdFirst + IDM_DISPLAY_SETTINGS,
                    fType = MFT.MFT_STRING,
                    dwTypeData = menuPdfOutputSettings,
                    fState = MFS.MFS_ENABLED,
                    hbmpItem = menuPdfOutputSettings_Ptr
                };

                if (!NativeMethods.InsertMenuItem(hMenu, iMenu, true, ref mii))
                    return Marshal.GetHRForLastWin32Error();

                // Convert to WORD (Only for PDF FILES and only for One Selected File)
                if (!blnIsMultipleFilesSelected & blnIsSelectedFilePDF)
                {
                    // Without a formatted name the Word item keeps its previous caption instead of
                    // the template.
                    if (Operators.CompareString(SelectedFileName, "", false) != 0)
                        menuPdfToDocx = Strings.Replace(GENERATE_FILE_DOCX, "<FileName>", SelectedFileName, 1, -1, CompareMethod.Binary);

                    // Each optional item takes the next offset only when it is added, so the
                    // offsets stay consecutive for the current selection.
                    iPos += 1u; IDM_DISPLAY_PDF_TO_DOCX = iPos;

                    var miiPdfToDocx = new MENUITEMINFO
                    {
                        cbSize = Convert.ToUInt32(Marshal.SizeOf(typeof(MENUITEMINFO))),
                        fMask = MIIM.MIIM_STATE | MIIM.MIIM_ID | MIIM.MIIM_STRING | MIIM.MIIM_BITMAP | MIIM.MIIM_FTYPE,
                        wID = idCmdFirst + IDM_DISPLAY_PDF_TO_DOCX,
                        fType = MFT.MFT_STRING,
                        dwTypeData = menuPdfToDocx,
                        fState = MFS.MFS_ENABLED,
                        hbmpItem = menuPdfToDocx_Ptr
                    };
                    if (!NativeMethods.InsertMenuItem(hMenu, iMenu, true, ref miiPdfToDocx))
                        return Marshal.GetHRForLastWin32Error();
                }

                if (intShowContextMenuEmailPDF != 0)
                {
                    iPos += 1u; IDM_DISPLAY_EMAIL = iPos;

                    var miiEmail = new MENUITEMINFO
                    {
                        cbSize = Convert.ToUInt32(Marshal.SizeOf(typeof(MENUITEMINFO))),
                        fMask = MIIM.MIIM_STATE | MIIM.MIIM_ID | MIIM.MIIM_STRING | MIIM.MIIM_BITMAP | MIIM.MIIM_FTYPE,
                        wID = idCmdFirst + IDM_DISPLAY_EMAIL,
                        fType = MFT.MFT_STRING,
                        dwTypeData = menuEmailAsPdf,
                        fState = MFS.MFS_ENABLED,
                        hbmpItem = menuEmailAsPdf_Ptr
                    };
                    if (!NativeMethods.InsertMenuItem(hMenu, iMenu, true, ref miiEmail))
                        return Marshal.GetHRForLastWin32Error();
                }

                // Create and Append to PDF
                if (intShowContextMenuAppendPDF != 0)
                {
                    iPos += 1u; IDM_DISPLAY_APPEND = iPos;
                    var miiAppend = new MENUITEMINFO
                    {
                        cbSize = Convert.ToUInt32(Marshal.SizeOf(typeof(MENUITEMINFO))),
                        fMask = MIIM.MIIM_STATE | MIIM.MIIM_ID | MIIM.MIIM_STRING | MIIM.MIIM_BITMAP | MIIM.MIIM_FTYPE,
                        wID = idCmdFirst + IDM_DISPLAY_APPEND,
                        fType = MFT.MFT_STRING,
                        dwTypeData = menuAppendToPdf,
                        fState = MFS.MFS_ENABLED
                    };


                    miiAppend.hbmpItem = menuAppendToPdf_Ptr;


                    if (!NativeMethods.InsertMenuItem(hMenu, iMenu, true, ref miiAppend))
                        return Marshal.GetHRForLastWin32Error();
                }

                // Save to PDF Advanced
                var miiSaveAdvanced = new MENUITEMINFO
                {
                    cbSize = Convert.ToUInt32(Marshal.SizeOf(typeof(MENUITEMINFO))),
                    fMask = MIIM.MIIM_STATE | MIIM.MIIM_ID | MIIM.MIIM_STRING | MIIM.MIIM_BITMAP | MIIM.MIIM_FTYPE,
                    wID = idCmdFirst + IDM_DISPLAY_CONVERT,
                    fType = MFT.MFT_STRING,
                    dwTypeData = menuSaveToPdfAdvanced,
                    fState = MFS.MFS_ENABLED,
                    hbmpItem = menuSaveToPdfAdvanced_Ptr
                };


                // Save to Pdf (Advanced) is always added, using the fixed offset
                // IDM_DISPLAY_CONVERT without advancing iPos.
                if (!NativeMethods.InsertMenuItem(hMenu, iMenu, true, ref miiSaveAdvanced))
                    return Marshal.GetHRForLastWin32Error();

                // Combine to One PDF
                if (blnIsMultipleFilesSelected | blnIsFolderSelected | blnIsSelectedFileZIP)
                {
                    // Combine is offered for several items, a selected folder or a single ZIP
                    // file.
                    iPos += 1u; IDM_DISPLAY_COMBINE = iPos;
                    var miiCombine = new MENUITEMINFO
                    {
                        cbSize = Convert.ToUInt32(Marshal.SizeOf(typeof(MENUITEMINFO))),
                        fMask = MIIM.MIIM_STATE | MIIM.MIIM_ID | MIIM.MIIM_STRING | MIIM.MIIM_BITMAP | MIIM.MIIM_FTYPE,
                        wID = idCmdFirst + IDM_DISPLAY_COMBINE,
                        fType = MFT.MFT_STRING,
                        dwTypeData = menuCombineToOnePdf,
                        fState = MFS.MFS_ENABLED
                    };


                    miiCombine.hbmpItem = menuCombineToOnePdf_Ptr;


                    if (!NativeMethods.InsertMenuItem(hMenu, iMenu, true, ref miiCombine))
                        return Marshal.GetHRForLastWin32Error();
                }

                // Quick conversion needs the switch on, a selection that is not a PDF and a
                // supported file. With several items these flags keep the values Initialize reset,
                // and SelectedFileName is empty, so the item appears with the bare template
                // caption.
                if (intShowContextMenuQuickPDF != 0 & !blnIsSelectedFilePDF & blnIsSelectedFileSupported)
                {

                    iPos += 1u; IDM_DISPLAY_QUICK = iPos;
                    var miiQuick = new MENUITEMINFO
                    {
                        cbSize = Convert.ToUInt32(Marshal.SizeOf(typeof(MENUITEMINFO))),
                        fMask = MIIM.MIIM_STATE | MIIM.MIIM_ID | MIIM.MIIM_STRING | MIIM.MIIM_BITMAP | MIIM.MIIM_FTYPE,
                        wID = idCmdFirst + IDM_DISPLAY_QUICK,
                        fType = MFT.MFT_STRING
                    };

                    // Plug in FileName into context menu 


                    if (Operators.CompareString(SelectedFileName, "", false) == 0)
                        menuQuickPdf = GENERATE_FILE_PDF;
                    else if (!blnIsSelectedFileZIP)
                    {
                        // For a folder named Reports the caption becomes Instant
                        // 'Reports\<FileName>.pdf', with the placeholder kept after the folder
                        // name.
                        if (blnIsFolderSelected)
                            // A Folder has been selected
                            menuQuickPdf = Strings.Replace(GENERATE_FILE_PDF, "<FileName>", SelectedFileName + @"\" + @"<FileName>", 1, -1, CompareMethod.Binary);
                        else
                            menuQuickPdf = Strings.Replace(GENERATE_FILE_PDF, "<FileName>", SelectedFileName, 1, -1, CompareMethod.Binary);
                    }
                    // Is a ZIP file selected
                    else if (intZipFileToPDFSubfolder == 0)
                        // Zip Files are not extracted to Folder
                        if (intZIPChoice == 0)
                            menuQuickPdf = GENERATE_FILE_PDF;
                        else
                            menuQuickPdf = Strings.Replace(GENERATE_FILE_PDF, "<FileName>", SelectedFileName, 1, -1, CompareMethod.Binary);
                    else
                    // Zip Files are extracted to Folder
                    if (intZIPChoice == 0)
                        menuQuickPdf = Strings.Replace(GENERATE_FILE_PDF, "<FileName>", SelectedFileName + @"\" + @"<FileName>", 1, -1, CompareMethod.Binary);
                    else
                        menuQuickPdf = Strings.Replace(GENERATE_FILE_PDF, "<FileName>", SelectedFileName + @"\" + SelectedFileName, 1, -1, CompareMethod.Binary);


                    // For a ZIP named archive with subfolder extraction and intZIPChoice nonzero
                    // the caption reads Instant 'archive\archive.pdf'; with no subfolder and
                    // intZIPChoice 0 it stays the bare template.
                    miiQuick.dwTypeData = menuQuickPdf;
                    miiQuick.fState = MFS.MFS_ENABLED;

                    miiQuick.hbmpItem = menuQuickPdf_Ptr;


                    if (!NativeMethods.InsertMenuItem(hMenu, iMenu, true, ref miiQuick))
                        return Marshal.GetHRForLastWin32Error();
                }


                // add last separator as a menu item
                mii = new MENUITEMINFO
                {
                    cbSize = Convert.ToUInt32(Marshal.SizeOf(typeof(MENUITEMINFO))),
                    fMask = MIIM.MIIM_TYPE,
                    fType = MFT.MFT_SEPARATOR
                };

                // The closing separator is inserted last, so it ends up at the top of this group.
                if (!NativeMethods.InsertMenuItem(hMenu, iMenu, true, ref mii))
                    return Marshal.GetHRForLastWin32Error();


                // Return an HRESULT value with the severity set to SEVERITY_SUCCESS. 
                // Set the code value to the offset of the largest command identifier 
                // that was assigned, plus one (1).
                res = WinError.MAKE_HRESULT(WinError.SEVERITY_SUCCESS, 0, iPos + 1u);
            }
            // Example: with every optional item shown, offsets 0 to 6 are in use and the HRESULT
            // code is 7; in drag mode the code is 0 and nothing is added.
            return res;
        }

        /// <summary>
        /// Reads CMINVOKECOMMANDINFO, and reads the EX form only when cbSize matches it and
        /// CMIC_MASK_UNICODE is set. A verb with nonzero high 16 bits is a string pointer that must
        /// equal verbConvertToPDF exactly to run Save Advanced; any other string throws E_FAIL.
        /// Otherwise the low word is an offset matched against the IDM_ fields in order, and the
        /// first match chooses the action.
        /// </summary>
        public void InvokeCommand(IntPtr pici)
        {
            bool InvokeIsUnicode = false;

            // Get the name of the verb supplied by the user from the CMINVOKECOMMANDINFO/CMINVOKECOMMANDINFOEX structure.
            // The documentation for the structures says that the lpVerb member can be either of type LPCSTR or LPCWSTR,
            // but the fMask member will indicate. So here we check the fMask member.
            object oTest = Marshal.PtrToStructure(pici, typeof(CMINVOKECOMMANDINFO));
            CMINVOKECOMMANDINFO iciBase = oTest == null ? default : (CMINVOKECOMMANDINFO)oTest;
            var iciEx = default(CMINVOKECOMMANDINFOEX);
            if (iciBase.cbSize == Marshal.SizeOf(typeof(CMINVOKECOMMANDINFOEX)))
            {
                if ((iciBase.fMask & (uint)CMIC.CMIC_MASK_UNICODE) != 0u)
                {
                    InvokeIsUnicode = true;
                    object oTestEx = Marshal.PtrToStructure(pici, typeof(CMINVOKECOMMANDINFOEX));
                    iciEx = oTestEx == null ? default : (CMINVOKECOMMANDINFOEX)oTestEx;
                }
            }
            // In the Unicode case with an integer verbW, control falls through to the offset
            // tests, which read verb from the base structure.
            if (!InvokeIsUnicode && (iciBase.verb.ToInt64() >> 16) != 0)
            {
                if (Operators.CompareString(Marshal.PtrToStringAnsi(iciBase.verb), verbConvertToPDF, false) == 0)
                {
                    OnExecuteMenuCommand(enActionType.PdfSaveAdvanced, iciBase.hwnd);
                    return;
                }
                Marshal.ThrowExceptionForHR(WinError.E_FAIL);
            }
            else
            if (InvokeIsUnicode && (iciEx.verbW.ToInt64() >> 16) != 0)
            {
                if (Operators.CompareString(Marshal.PtrToStringUni(iciEx.verbW), verbConvertToPDF, false) == 0)
                {
                    OnExecuteMenuCommand(enActionType.PdfSaveAdvanced, iciBase.hwnd);
                    return;
                }
                Marshal.ThrowExceptionForHR(WinError.E_FAIL);
            }
            else if (NativeMethods.LowWord(iciBase.verb.ToInt32()) == IDM_DISPLAY_CONVERT)
            {
                OnExecuteMenuCommand(enActionType.PdfSaveAdvanced, iciBase.hwnd);
            }
            else if (NativeMethods.LowWord(iciBase.verb.ToInt32()) == IDM_DISPLAY_COMBINE)
            {
                OnExecuteMenuCommand(enActionType.PdfCombine, iciBase.hwnd);
            }
            else if (NativeMethods.LowWord(iciBase.verb.ToInt32()) == IDM_DISPLAY_APPEND)
            {
                OnExecuteMenuCommand(enActionType.PdfAppend, iciBase.hwnd);
            }
            else if (NativeMethods.LowWord(iciBase.verb.ToInt32()) == IDM_DISPLAY_EMAIL)
            {
                OnExecuteMenuCommand(enActionType.PdfEmail, iciBase.hwnd);
            }
            else if (NativeMethods.LowWord(iciBase.verb.ToInt32()) == IDM_DISPLAY_SETTINGS)
            {
                OnExecuteMenuCommand(enActionType.PdfSettings, iciBase.hwnd);
            }
            else if (NativeMethods.LowWord(iciBase.verb.ToInt32()) == IDM_DISPLAY_QUICK)
            {
                OnExecuteMenuCommand(enActionType.PdfQuick, iciBase.hwnd);
            }
            else if (NativeMethods.LowWord(iciBase.verb.ToInt32()) == IDM_DISPLAY_PDF_TO_DOCX)
            {
                OnExecuteMenuCommand(enActionType.PdfToDocx, iciBase.hwnd);
            }

            else
                Marshal.ThrowExceptionForHR(WinError.E_FAIL);
        }

        /// <summary>
        /// Answers only for offset IDM_DISPLAY_CONVERT; for other offsets, and for any flag not
        /// listed in the switch, it returns without writing to pszName, and validation requests
        /// simply succeed.
        /// </summary>
        public void GetCommandString(UIntPtr idCmd, uint uFlags, IntPtr pReserved, StringBuilder pszName, uint cchMax)
        {
            if (idCmd.ToUInt32() == IDM_DISPLAY_CONVERT)
            {
                var flags = (GCS)uFlags;
                switch (flags)
                {
                    case GCS.GCS_VALIDATEA:
                    case GCS.GCS_VALIDATEW:
                        {
                            break;
                        }

                    // The verb must fit together with its terminating null: OpenInFileToPDF has 15
                    // characters, so cchMax must be at least 16. The cast to long makes cchMax 0
                    // compare as -1 instead of wrapping around.
                    case GCS.GCS_VERBW:
                        {
                            // Attempt to get the length of the string plus null
                            if (verbCanonicalName.Length > (long)cchMax - 1L)
                                // Not enough room to fit the verb string + null
                                Marshal.ThrowExceptionForHR(WinError.STRSAFE_E_INSUFFICIENT_BUFFER);

                            // Fits, so copy it over
                            pszName.Clear();   // Clear previously appended helptext
                            pszName.Append(verbCanonicalName);
                            break;
                        }

                    // The help text has 23 characters and needs a cchMax of at least 24; a smaller
                    // buffer throws STRSAFE_E_INSUFFICIENT_BUFFER.
                    case GCS.GCS_HELPTEXTW:
                        {
                            if (verbHelpText.Length > (long)cchMax - 1L)
                                Marshal.ThrowExceptionForHR(WinError.STRSAFE_E_INSUFFICIENT_BUFFER);

                            pszName.Clear();
                            pszName.Append(verbHelpText);
                            break;
                        }
                }
            }
        }

        /// <summary>
        /// Numeric action codes sent as the last command-line argument: PdfQuick is 1, the
        /// following members count up to AboutMode at 9, PdfToDocx is 13 and PdfNone is -1.
        /// Changing any value changes what the receiving executable reads.
        /// </summary>
        public enum enActionType
        {
            PdfNone=-1,
            PdfQuick=1, // must match with ExeNameToOpenFilesCmdHandler
            PdfSaveAdvanced, // must match with ExeNameToOpenFilesCmdHandler
            PdfCombine, // must match with ExeNameToOpenFilesCmdHandler
            PdfAppend, // must match with ExeNameToOpenFilesCmdHandler
            PdfEmail, // must match with ExeNameToOpenFilesCmdHandler
            PdfSettings, // must match with ExeNameToOpenFilesCmdHandler
            PdfAutomation, // must match with ExeNameToOpenFilesCmdHandler
            LicenseMode, // must match with ExeNameToOpenFilesCmdHandler
            AboutMode,               
            PdfToDocx=13
        }
    }
}
