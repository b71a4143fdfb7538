' Adds a set of PDF commands to the Windows shell context menu as a COM extension, and starts an
' external program for the command the user picks. The shell calls Initialize first. It reads the
' selected paths from the CF_HDROP data object into selectedFiles and sets the single-file, PDF
' and image flags. QueryContextMenu then uses those flags to decide which items to insert, and
' records each item's command offset in the IDM_DISPLAY_* fields. InvokeCommand maps the offset
' the shell passes back onto an enActionType member, and OnExecuteMenuCommand starts one of two
' executables beside this assembly, passing the quoted paths and the action number. The
' constructor builds one GDI bitmap per icon and Finalize deletes them, while the shared Register,
' RegisterExtensions and Unregister methods write and remove the shell registration for each
' MyExts entry.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Text
Imports System.Drawing
Imports Win32
Imports Microsoft.Win32
Imports System.IO
Imports PeldeNor.ConvertTools
Imports System.Diagnostics
Imports System.Reflection
Imports System.Runtime.Versioning
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports System.Linq
Imports PeldeNor.PdfEditorPlugin

''' <summary>
''' Register and Unregister read this Guid through T.GUID, so shell entries written under an earlier
''' value are not removed by Unregister after it changes.
''' </summary>
<ComVisible(True)>
<Guid("4033F887-CCAF-49BD-B3DB-1AA3C6776F2B")>
<ClassInterface(ClassInterfaceType.None)>
Public Class FileToPDFMenu
    Implements IShellExtInit, IContextMenu

    ''' <summary>
    ''' OnExecuteMenuCommand joins both names to this assembly's folder. AppReaderName serves only
    ''' the View action, and AppProcessName serves every other action.
    ''' </summary>
    Private Const AppProcessName As String = "PeldeNor.PdfProcess.exe"
    Private Const AppReaderName As String = "PeldeNor.PdfReader.exe"
    ''' <summary>
    ''' QueryContextMenu replaces &lt;FileName&gt; with SelectedFileName to label the Word item.
    ''' With SelectedFileName report, the label reads Convert to Word 'report.docx'.
    ''' </summary>
    Private Const GENERATE_FILE_DOCX As String = "Convert to Word '<FileName>.docx'"

    ' menu item names
    Private menuOcr As String = "OCR"
    ''' <summary>
    ''' These labels become the dwTypeData text of the inserted items. menuPdfToDocx is overwritten
    ''' in QueryContextMenu whenever a single file name is known, and it keeps that text for later
    ''' calls on the same instance.
    ''' </summary>
    Private menuPdfOutputSettings As String = "Pdf Output Settings..."
    Private menuViewPdf As String = "View Pdf"
    Private menuPrintPdf As String = "Print Pdf"
    Private menuPdfSplit As String = "Split into multiple Pdf files"
    Private menuPdfMerge As String = "Merge with other Documents"
    Private menuPdfOrganize As String = "Insert, Rotate, Organize pages in Pdf"
    Private menuPdfEmbed As String = "Insert, Extract, Remove files from Pdf"
    Private menuPdfStamp As String = "Insert Watermark to Pdf"
    Private menuPdfSign As String = "Insert Digital Signature to Pdf"
    Private menuPdfLock As String = "Encrypt and Lock Pdf"
    Private menuPdfUnlock As String = "Decrypt and Unlock Pdf"
    Private menuPdfToDocx As String = "Convert to Word (*.docx)"
    Private menuPdfExtractImages As String = "Extract Images from Pdf"
    Private menuPdfBates As String = "Insert Bates to Pdf"
    Private menuPdfNumbering As String = "Insert Page Number to Pdf"
    Private menuPdfToImage As String = "Convert Pdf pages to Images"
    Private menuPdfToText As String = "Convert Pdf pages to Text or Html"

    ''' <summary>
    ''' GetCommandString returns these for the Settings item only: the first as its canonical verb
    ''' and the second as its help text. Each must fit the caller's buffer with one slot left for
    ''' the terminator.
    ''' </summary>
    Private verbCanonicalName As String = "OpenInEditorPDF"
    Private verbHelpText As String = "Open with PeldeNor PDF Editor plug-in"

    ''' <summary>
    ''' When True, OnExecuteMenuCommand passes only the first selected path, so the action number
    ''' appended after the paths is not sent.
    ''' </summary>
    Private FeedFirstFileOnly As Boolean = False
    Private LogFile As String = "FileToPDFDebug.log"
    Private LogActive As Boolean = False
    Private LogAppend As Boolean = False
    Private AddSeperator As Boolean = False

    ''' <summary>
    ''' The constructor loads these resource names through GetPseudoTransparentBitmap, and each must
    ''' name a Bitmap resource or construction fails. Unlock and Extract Images have no entry here,
    ''' so those two items carry no icon.
    ''' </summary>
    Private bmpPdfOutputSettings As String = "SettingsPDF"
    Private bmpPdfView As String = "view_pdf"
    Private bmpPdfPrint As String = "print"
    Private bmpPdfSplit As String = "split"
    Private bmpPdfOrganize As String = "rotate"
    Private bmpPdfMerge As String = "merge"
    Private bmpOcr As String = "ocr"
    Private bmpPdfEmbed As String = "embed"
    Private bmpPdfStamp As String = "watermark"
    Private bmpPdfBates As String = "bates"
    Private bmpPdfSign As String = "sign"
    Private bmpPdfLock As String = "lock"
    Private bmpPdfToDocx As String = "word"
    Private bmpPdfNumbering As String = "page_number"
    Private bmpPdfToImage As String = "convert_to_image"
    Private bmpPdfToText As String = "convert_to_text"

    ''' <summary>
    ''' Only pixels with exactly this ARGB value are repainted. newBackColor is filled with the
    ''' default ContextMenuStrip back color on the first icon and then reused for the rest.
    ''' </summary>
    Private oldBackColor As Color = Color.Transparent
    Private newBackColor As Color? = Nothing

    ''' <summary>
    ''' Initialize fills this with one full path per selected item, in the order DragQueryFile
    ''' reports them. OnExecuteMenuCommand appends the action number to this same list before it
    ''' builds the command line.
    ''' </summary>
    Private selectedFiles As List(Of String)
    Private SelectedFileName As String
    ''' <summary>
    ''' Initialize sets the PDF, image and name values only when exactly one item is selected. With
    ''' several items it resets them to False and empty, so QueryContextMenu then offers only
    ''' Settings.
    ''' </summary>
    Private blnIsSelectedFilePDF As Boolean = False
    Private blnIsSelectedFileImage As Boolean = False
    Private blnIsMultipleFilesSelected As Boolean = False

    ''' <summary>
    ''' OnExecuteMenuCommand sends the numeric value of the chosen member as the last command-line
    ''' argument, so renumbering a member changes what the launched program receives. PdfNone marks
    ''' that no command has been matched.
    ''' </summary>
    Enum enActionType
        PdfNone = -1
        PdfQuick = 1
        PdfSaveAdvanced = 2
        PdfCombine = 3
        PdfAppend = 4
        PdfEmail = 5
        PdfSettings = 6
        PdfAutomation = 7
        LicenseMode = 8
        AboutMode = 9
        PdfSplit = 10
        PdfMerge = 11
        PdfOrganize = 12
        PdfToDocx = 13
        PdfNumbering = 14
        PdfStamp = 15
        PdfLock = 16
        PdfUnlock = 17
        PdfToImage = 18
        PdfToText = 19
        PdfEmbed = 20
        PdfInsertBates = 21
        PdfSign = 22
        PdfExtractImages = 23
        PdfPrint = 24
        PdfViewer = 25
        Ocr = 26
    End Enum

    ''' <summary>
    ''' OnExecuteMenuCommand rebuilds this for each command from this assembly's folder. It cannot
    ''' be empty afterwards, because the separator and the file name are always appended.
    ''' </summary>
    Private targetApp As String = ""
    ''' <summary>
    ''' These hold the GDI bitmap handles built in the constructor and handed to the menu items as
    ''' hbmpItem. They belong to this instance and are released only in Finalize.
    ''' </summary>
    Private menuPdfOutputSettings_Ptr As IntPtr = IntPtr.Zero
    Private menuPdfView_Ptr As IntPtr = IntPtr.Zero
    Private menuPdfPrint_Ptr As IntPtr = IntPtr.Zero
    Private menuPdfSplit_Ptr As IntPtr = IntPtr.Zero
    Private menuPdfOrganize_Ptr As IntPtr = IntPtr.Zero
    Private menuPdfMerge_Ptr As IntPtr = IntPtr.Zero
    Private menuPdfStamp_Ptr As IntPtr = IntPtr.Zero
    Private menuPdfSign_Ptr As IntPtr = IntPtr.Zero
    Private menuPdfLock_Ptr As IntPtr = IntPtr.Zero
    Private menuPdfToDocx_Ptr As IntPtr = IntPtr.Zero
    Private menuPdfEmbed_Ptr As IntPtr = IntPtr.Zero
    Private menuPdfBates_Ptr As IntPtr = IntPtr.Zero
    Private menuPdfNumbering_Ptr As IntPtr = IntPtr.Zero
    Private menuPdfToImage_Ptr As IntPtr = IntPtr.Zero
    Private menuPdfToText_Ptr As IntPtr = IntPtr.Zero
    Private menuOcr_Ptr As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' QueryContextMenu assigns these offsets from idCmdFirst, counting from 1 in insertion order.
    ''' They persist in the instance, so an item not inserted by the latest call keeps its earlier
    ''' value or zero. InvokeCommand tests them in a fixed order, and the first equal field wins.
    ''' </summary>
    Private IDM_DISPLAY_OCR As UInteger
    Private IDM_DISPLAY_SETTINGS As UInteger = 0
    Private IDM_DISPLAY_VIEW As UInteger
    Private IDM_DISPLAY_PRINT As UInteger
    Private IDM_DISPLAY_SPLIT As UInteger
    Private IDM_DISPLAY_ORGANIZE As UInteger
    Private IDM_DISPLAY_MERGE As UInteger
    Private IDM_DISPLAY_STAMP As UInteger
    Private IDM_DISPLAY_SIGN As UInteger
    Private IDM_DISPLAY_LOCK As UInteger
    Private IDM_DISPLAY_UNLOCK As UInteger
    Private IDM_DISPLAY_PDF_TO_DOCX As UInteger
    Private IDM_DISPLAY_EXTRACT_IMAGES As UInteger
    Private IDM_DISPLAY_EMBED As UInteger
    Private IDM_DISPLAY_BATES As UInteger
    Private IDM_DISPLAY_NUMBERING As UInteger
    Private IDM_DISPLAY_PDF_TO_IMAGE As UInteger
    Private IDM_DISPLAY_PDF_TO_TEXT As UInteger

    Private AsmHandlerName As String = ""

    ''' <summary>
    ''' Drops at most one trailing slash or backslash, so a path ending in two backslashes loses
    ''' only the last one. An empty string comes back empty. If an error is raised, the handler
    ''' clears it and the function returns Nothing, because no value was assigned.
    ''' </summary>
    Public Function fncClearEndSlash(ByVal strPath As String) As String
        On Error GoTo PROC_ERR
        Dim fncRtn As String = ""
        If Microsoft.VisualBasic.Right(strPath, 1) = "/" Or Microsoft.VisualBasic.Right(strPath, 1) = "\" Then
            fncRtn = Microsoft.VisualBasic.Left(strPath, Microsoft.VisualBasic.Len(strPath) - 1)
        Else
            fncRtn = (strPath)
        End If
        Return fncRtn
PROC_EXIT:
        Exit Function
PROC_ERR:
        Err.Clear()
        Resume PROC_EXIT
    End Function

    ''' <summary>
    ''' This loads the named bitmap resource and repaints every pixel exactly equal to
    ''' oldBackColor with the default ContextMenuStrip back color, so the icon blends into the
    ''' menu, and returns it as a GDI bitmap handle; the Bitmap itself is disposed. The name must
    ''' exist as a Bitmap resource. A missing name yields Nothing, and the pixel loop then throws.
    ''' </summary>
    Private Function GetPseudoTransparentBitmap(ByVal strIcon As String) As IntPtr
        Dim pseudoTransparentButton As Bitmap = DirectCast(My.Resources.ResourceManager.GetObject(strIcon), Bitmap)
        Dim h%

        ' The menu strip is created only to read its default BackColor, once per instance. Every
        ' later icon reuses the cached value.
        If Not newBackColor.HasValue Then
            Dim tempMenu As New System.Windows.Forms.ContextMenuStrip()
            newBackColor = tempMenu.BackColor
            tempMenu.Dispose()
        End If

        h = oldBackColor.ToArgb()

        ' GetPixel and SetPixel visit each pixel one at a time, so the cost grows with width times
        ' height. A 16 by 16 icon takes 256 reads.
        For x As Integer = 0 To pseudoTransparentButton.Width - 1
            For y As Integer = 0 To pseudoTransparentButton.Height - 1
                If pseudoTransparentButton.GetPixel(x, y).ToArgb() = h Then
                    pseudoTransparentButton.SetPixel(x, y, newBackColor.Value)
                End If
            Next

        Next

        ' GetHbitmap creates a separate GDI bitmap, so the managed Bitmap can be disposed here.
        ' The returned handle stays valid until DeleteObject is called on it in Finalize.
        Dim hBitmap As IntPtr = pseudoTransparentButton.GetHbitmap()
        pseudoTransparentButton.Dispose()
        Return hBitmap
    End Function

    ''' <summary>
    ''' Field initializers have already set the bmp names when this body runs, so each non-empty
    ''' name yields one GDI handle. Any exception from a load, such as a missing resource, aborts
    ''' creation of the COM object.
    ''' </summary>
    Sub New()
        MyBase.New
        Dim t As Type = Me.GetType
        Dim handlerName As String = $"{ t.Assembly.GetName().Name }.{ t.Namespace }.{ t.Name } Class"

        ' An empty list keeps selectedFiles non-null until Initialize replaces it.
        selectedFiles = New Generic.List(Of String)

        If Not String.IsNullOrEmpty(bmpPdfView) Then
            menuPdfView_Ptr = GetPseudoTransparentBitmap(bmpPdfView)
        End If
        If Not String.IsNullOrEmpty(bmpPdfPrint) Then
            menuPdfPrint_Ptr = GetPseudoTransparentBitmap(bmpPdfPrint)
        End If

        If Not String.IsNullOrEmpty(bmpPdfSplit) Then
            menuPdfSplit_Ptr = GetPseudoTransparentBitmap(bmpPdfSplit)
        End If
        If Not String.IsNullOrEmpty(bmpPdfOrganize) Then
            menuPdfOrganize_Ptr = GetPseudoTransparentBitmap(bmpPdfOrganize)
        End If
        If Not String.IsNullOrEmpty(bmpPdfMerge) Then
            menuPdfMerge_Ptr = GetPseudoTransparentBitmap(bmpPdfMerge)
        End If

        If Not String.IsNullOrEmpty(bmpPdfStamp) Then
            menuPdfStamp_Ptr = GetPseudoTransparentBitmap(bmpPdfStamp)
        End If
        If Not String.IsNullOrEmpty(bmpPdfEmbed) Then
            menuPdfEmbed_Ptr = GetPseudoTransparentBitmap(bmpPdfEmbed)
        End If
        If Not String.IsNullOrEmpty(bmpPdfBates) Then
            menuPdfBates_Ptr = GetPseudoTransparentBitmap(bmpPdfBates)
        End If
        If Not String.IsNullOrEmpty(bmpPdfSign) Then
            menuPdfSign_Ptr = GetPseudoTransparentBitmap(bmpPdfSign)
        End If
        If Not String.IsNullOrEmpty(bmpPdfLock) Then
            menuPdfLock_Ptr = GetPseudoTransparentBitmap(bmpPdfLock)
        End If

        If Not String.IsNullOrEmpty(bmpPdfNumbering) Then
            menuPdfNumbering_Ptr = GetPseudoTransparentBitmap(bmpPdfNumbering)
        End If
        If Not String.IsNullOrEmpty(bmpPdfToImage) Then
            menuPdfToImage_Ptr = GetPseudoTransparentBitmap(bmpPdfToImage)
        End If
        If Not String.IsNullOrEmpty(bmpPdfToDocx) Then
            menuPdfToDocx_Ptr = GetPseudoTransparentBitmap(bmpPdfToDocx)
        End If
        If Not String.IsNullOrEmpty(bmpPdfToText) Then
            menuPdfToText_Ptr = GetPseudoTransparentBitmap(bmpPdfToText)
        End If


        If Not String.IsNullOrEmpty(bmpPdfOutputSettings) Then
            menuPdfOutputSettings_Ptr = GetPseudoTransparentBitmap(bmpPdfOutputSettings)
        End If

        If Not String.IsNullOrEmpty(bmpOcr) Then
            menuOcr_Ptr = GetPseudoTransparentBitmap(bmpOcr)
        End If
    End Sub

    ''' <summary>
    ''' Runs on the finalizer thread once the garbage collector reclaims the instance, so the
    ''' bitmaps live as long as the object does. Zero handles, belonging to icons never loaded, are
    ''' skipped.
    ''' </summary>
    Protected Overrides Sub Finalize()
        For Each h As IntPtr In {menuPdfView_Ptr, menuPdfPrint_Ptr, menuPdfSplit_Ptr, menuPdfOrganize_Ptr, menuPdfMerge_Ptr, menuPdfStamp_Ptr, menuPdfEmbed_Ptr, menuPdfBates_Ptr,
                                 menuPdfSign_Ptr, menuPdfLock_Ptr, menuPdfNumbering_Ptr, menuPdfToImage_Ptr, menuPdfToDocx_Ptr, menuPdfToText_Ptr, menuPdfOutputSettings_Ptr, menuOcr_Ptr}
            If h <> IntPtr.Zero Then DeleteObject(h)
        Next
        MyBase.Finalize()
    End Sub

    ''' <summary>
    ''' Doubles trailing backslashes so the closing quote that follows stays a quote.
    ''' </summary>
    Private Shared Function fncDoubleEndSlash(ByVal strArg As String) As String
        ' Counts the trailing backslashes as the length removed by TrimEnd and appends that many
        ' again. C:\Docs\ has 8 characters and 7 after trimming, so it becomes C:\Docs\\, which
        ' command-line parsing reads back as C:\Docs\ before the closing quote. A string with no
        ' trailing backslash comes back unchanged.
        Return strArg & New String("\"c, strArg.Length - strArg.TrimEnd("\"c).Length)
    End Function

    Private Sub OnExecuteMenuCommand(ByVal intActionType As enActionType, ByVal hWnd As IntPtr)
        Dim strArguments As String = "", strQuote As String = """"

        ' Both executables are looked up in the folder of this assembly's file, not in the shell's
        ' working directory.
        Dim strAppFolder As String = Path.GetDirectoryName(Assembly.GetAssembly(Me.GetType()).Location)

        ' Only the viewer action is routed to AppReaderName.
        If intActionType = enActionType.PdfViewer Then
            ' fncClearEndSlash drops a trailing slash so the join does not double the
            ' separator: "C:\Tools\" becomes "C:\Tools".
            targetApp = fncClearEndSlash(strAppFolder) & Path.DirectorySeparatorChar & AppReaderName
        Else
            targetApp = fncClearEndSlash(strAppFolder) & Path.DirectorySeparatorChar & AppProcessName
        End If
        If String.IsNullOrEmpty(targetApp) Then
            Throw New FileNotFoundException("cannot find targetApp", targetApp)
        End If

        ' With no selection nothing is started. CStr of the enum gives its number, such as 10 for
        ' PdfSplit, and this number becomes the last list entry, so it is quoted and passed like a
        ' path.
        If selectedFiles.Count > 0 Then
            selectedFiles.Add(CStr(intActionType))

            If FeedFirstFileOnly Then
                strArguments = $" { strQuote }{ fncDoubleEndSlash(selectedFiles(0)) }{ strQuote } "
            Else
                ' Each entry is wrapped in quotes with one space on each side. With C:\a.pdf
                ' selected and PdfSplit chosen, the arguments read  "C:\a.pdf"  "10"  with two
                ' spaces between the entries.
                For intC As Integer = 0 To selectedFiles.Count - 1
                    strArguments &= $" { strQuote }{ fncDoubleEndSlash(selectedFiles(intC)) }{ strQuote } "
                Next
            End If

            ' The working directory is the executable's own folder. Any failure to start the
            ' process, such as a missing file, is caught and dropped, so the click has no visible
            ' result.
            Dim psInfo As New ProcessStartInfo(targetApp)
            Try
                psInfo.Arguments = strArguments
                psInfo.WorkingDirectory = Path.GetDirectoryName(targetApp)
                Process.Start(psInfo)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' These are the shell registration keys the handler is written under. The single entry
    ''' AllFileSystemObjects covers files and folders alike. GetExtensions returns this same array
    ''' rather than a copy.
    ''' </summary>
    Shared MyExts() As String = {"AllFileSystemObjects"}
    Public Shared Function GetExtensions() As String()
        Return MyExts
    End Function

    ' register this class as a ShellExtContextMenuHandler class
    <ComRegisterFunction()>
    Public Shared Sub Register(T As Type)
        ' Runs during COM registration of the assembly because of ComRegisterFunction. It passes
        ' the class GUID, each MyExts entry and a display name built from the assembly, namespace
        ' and class to ShellExtReg. Errors are printed to the console and rethrown, so
        ' registration fails.
        Dim handlerName As String

        Try
            handlerName = $"{ T.Assembly.GetName().Name }.{ T.Namespace }.{ T.Name } Class"
            For Each Ext As String In MyExts
                ShellExtReg.RegisterShellExtContextMenuHandler(T.GUID, Ext, handlerName)
            Next
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' An exception from Unregister escapes before the Try. Errors raised while registering are
    ''' printed and rethrown.
    ''' </summary>
    Public Shared Sub RegisterExtensions(T As Type, exts() As String)
        Dim handlerName As String, strExt As String = ""

        ' Unregistering first means this call replaces the registration rather than adding to
        ' it. An entry is registered again only if it is found in MyExts, compared without regard
        ' to case.
        Unregister(T)
        Try
            handlerName = $"{ T.Assembly.GetName().Name }.{ T.Namespace }.{ T.Name } Class"
            For Each Ext As String In exts
                ' FirstOrDefault returns the spelling stored in MyExts, so allfilesystemobjects is
                ' registered as AllFileSystemObjects. An entry such as .pdf, which is not in
                ' MyExts, yields Nothing and is skipped without error.
                strExt = MyExts.FirstOrDefault(Function(x) String.Equals(x, Ext, StringComparison.OrdinalIgnoreCase))
                If strExt IsNot Nothing Then
                    ShellExtReg.RegisterShellExtContextMenuHandler(T.GUID, strExt, handlerName)
                End If
            Next
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Throw
        End Try
    End Sub

    ' unregister this class
    <ComUnregisterFunction()>
    Public Shared Sub Unregister(t As Type)
        ' Removes the handler from every MyExts entry, whichever ones RegisterExtensions actually
        ' registered. Errors are printed and rethrown.
        Try
            For Each Ext As String In MyExts
                ShellExtReg.UnregisterShellExtContextMenuHandler(t.GUID, Ext)
            Next
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Throw
        End Try
    End Sub
#Region "IShellExtInit Members"

    ''' <summary>
    ''' The shell calls this before QueryContextMenu. It rebuilds selectedFiles and the selection
    ''' flags from the data object on every call, so a reused instance reflects only the latest
    ''' selection.
    ''' </summary>
    Public Sub Initialize(ByVal pidlFolder As System.IntPtr, ByVal pDataObj As System.IntPtr, ByVal hKeyProgID As System.IntPtr) Implements Win32.IShellExtInit.Initialize
        If pDataObj = IntPtr.Zero Then
            Throw New ArgumentException()
        End If

        ' Prepare List object for Dragging FileTypes
        selectedFiles = New Generic.List(Of String)
        ' Asks the data object for the CF_HDROP file list in global memory, which is the format
        ' the shell uses for selected items. lindex -1 requests all of the data.
        Dim fe As New FORMATETC()
        fe.cfFormat = Convert.ToInt16(CLIPFORMAT.CF_HDROP)
        fe.ptd = IntPtr.Zero
        fe.dwAspect = DVASPECT.DVASPECT_CONTENT
        fe.lindex = -1
        fe.tymed = TYMED.TYMED_HGLOBAL
        Dim stm As New STGMEDIUM()

        ' get selected file(s)
        Dim dataObject As System.Runtime.InteropServices.ComTypes.IDataObject = DirectCast(Marshal.GetObjectForIUnknown(pDataObj), System.Runtime.InteropServices.ComTypes.IDataObject)
        ' GetData runs before the Try, so if it throws there is no medium yet to release.
        dataObject.GetData(fe, stm)

        Try

            ' Get a Pointer to the dropped list of file(s)
            Dim pDropFiles As IntPtr = stm.unionmember

            If pDropFiles = IntPtr.Zero Then
                Throw New ArgumentException()
            End If

            ' Get a count of the number of dropped files
            Dim nFiles As UInteger = DragQueryFile(pDropFiles, UInt32.MaxValue, Nothing, 0)

            ' nFiles is unsigned, so this guard also keeps nFiles - 1 from being computed for zero
            ' files. An empty list fails the call with E_FAIL.
            If nFiles > 0 Then

                SelectedFileName = ""
                blnIsSelectedFilePDF = False
                blnIsSelectedFileImage = False

                For uiFile As UInt32 = 0 To nFiles - 1
                    ' Each name is read into a 260-character buffer. A zero return, meaning
                    ' nothing was copied, becomes an E_FAIL exception, which makes Initialize
                    ' fail.
                    Dim filenameBuffer As New StringBuilder(260)
                    If (DragQueryFile(pDropFiles, uiFile, filenameBuffer, filenameBuffer.Capacity) = 0) Then
                        Marshal.ThrowExceptionForHR(WinError.E_FAIL)
                    End If

                    Dim ClickedFilename As String = filenameBuffer.ToString()

                    ' nFiles is fixed for the loop, so every pass sets the same multiple-selection
                    ' value. The name and type flags come only from the single file.
                    If (nFiles = 1) Then
                        blnIsMultipleFilesSelected = False
                        SelectedFileName = GetFileNameWithoutExtension(ClickedFilename)
                        blnIsSelectedFilePDF = IsPDFFile(ClickedFilename)
                        blnIsSelectedFileImage = IsImageFile(ClickedFilename)
                    Else
                        blnIsMultipleFilesSelected = True
                    End If

                    ' Add filename to the selectedFiles list object
                    selectedFiles.Add(ClickedFilename)
                Next
            Else
                Marshal.ThrowExceptionForHR(WinError.E_FAIL)
            End If
        Finally
            ' Frees the medium from GetData on both normal exit and exception, after the paths
            ' have been copied into managed strings.
            ReleaseStgMedium(stm)
        End Try

    End Sub
#End Region

#Region "IContextMenu Members"

    Public Function QueryContextMenu(ByVal hMenu As System.IntPtr, ByVal iMenu As UInteger, ByVal idCmdFirst As UInteger, ByVal idCmdLast As UInteger, ByVal uFlags As UInteger) As Integer Implements Win32.IContextMenu.QueryContextMenu

        ' Every item is inserted by position at the same index iMenu, so each new item lands above
        ' the previous one and the screen order is the reverse of the code order. For one PDF the
        ' menu reads, top to bottom: separator, View, Print, Split, Merge, Organize, Embed, Bates,
        ' Numbering, Watermark, Signature, Lock, Unlock, separator, Extract Images, Word, Images,
        ' Text, separator, Settings, OCR, separator.
        Dim currentIDM As UInteger = 0

        ' When the shell wants only the default verb, no items are added and zero command IDs are
        ' reported.
        If (CMF.CMF_DEFAULTONLY And uFlags) <> 0 Then
            Return WinError.MAKE_HRESULT(WinError.SEVERITY_SUCCESS, 0, 0)
        End If

        ' Use either InsertMenu or InsertMenuItem to add menu items.
        Dim sep_menuItem As New MENUITEMINFO()
        ' cbSize must be the marshalled size of MENUITEMINFO so the API knows which fields are
        ' present. Every item below sets it the same way.
        sep_menuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
        sep_menuItem.fMask = MIIM.MIIM_TYPE
        sep_menuItem.fType = MFT.MFT_SEPARATOR

        ' A failed insert returns the HRESULT of the last Win32 error. Items already inserted stay
        ' in the menu.
        If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, sep_menuItem) Then
            Return Marshal.GetHRForLastWin32Error()
        End If

        ' OCR is offered only for a single image or PDF, because both flags are False whenever
        ' several items are selected.
        If blnIsSelectedFileImage Or blnIsSelectedFilePDF Then
            ' OCR
            currentIDM += 1 : IDM_DISPLAY_OCR = currentIDM
            Dim ocrMenuItem As New MENUITEMINFO()
            ocrMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            ocrMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            ocrMenuItem.wID = idCmdFirst + IDM_DISPLAY_OCR
            ocrMenuItem.fType = MFT.MFT_STRING
            ' MIIM_STRING with MFT_STRING makes the menu take dwTypeData as the label, and
            ' MIIM_BITMAP shows hbmpItem beside it.
            ocrMenuItem.dwTypeData = menuOcr
            ocrMenuItem.fState = MFS.MFS_ENABLED
            ocrMenuItem.hbmpItem = menuOcr_Ptr

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, ocrMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If
        End If

        ' Settings
        currentIDM += 1 : IDM_DISPLAY_SETTINGS = currentIDM
        ' Settings is always inserted. For a selection that is neither a PDF nor an image it gets
        ' offset 1, and the method reports 2 IDs.
        Dim settingsMenuItem As New MENUITEMINFO()
        settingsMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
        settingsMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
        settingsMenuItem.wID = idCmdFirst + IDM_DISPLAY_SETTINGS
        settingsMenuItem.fType = MFT.MFT_STRING
        settingsMenuItem.dwTypeData = menuPdfOutputSettings
        settingsMenuItem.fState = MFS.MFS_ENABLED
        settingsMenuItem.hbmpItem = menuPdfOutputSettings_Ptr
        If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, settingsMenuItem) Then
            Return Marshal.GetHRForLastWin32Error()
        End If

        ' Add separator
        sep_menuItem = New MENUITEMINFO()
        sep_menuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
        sep_menuItem.fMask = MIIM.MIIM_TYPE
        sep_menuItem.fType = MFT.MFT_SEPARATOR

        If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, sep_menuItem) Then
            Return Marshal.GetHRForLastWin32Error()
        End If

        ' The PDF tools below appear only when exactly one PDF is selected.
        If (Not blnIsMultipleFilesSelected) And blnIsSelectedFilePDF Then
            ' Convert Pdf Pages to Text
            currentIDM += 1 : IDM_DISPLAY_PDF_TO_TEXT = currentIDM
            Dim pdfToTextMenuItem As New MENUITEMINFO()
            pdfToTextMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            pdfToTextMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            pdfToTextMenuItem.wID = idCmdFirst + IDM_DISPLAY_PDF_TO_TEXT
            pdfToTextMenuItem.fType = MFT.MFT_STRING
            pdfToTextMenuItem.dwTypeData = menuPdfToText
            pdfToTextMenuItem.fState = MFS.MFS_ENABLED
            pdfToTextMenuItem.hbmpItem = menuPdfToText_Ptr

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, pdfToTextMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            ' Convert Pdf Pages to Images
            currentIDM += 1 : IDM_DISPLAY_PDF_TO_IMAGE = currentIDM
            Dim pdfToImageMenuItem As New MENUITEMINFO()
            pdfToImageMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            pdfToImageMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            pdfToImageMenuItem.wID = idCmdFirst + IDM_DISPLAY_PDF_TO_IMAGE
            pdfToImageMenuItem.fType = MFT.MFT_STRING
            pdfToImageMenuItem.dwTypeData = menuPdfToImage
            pdfToImageMenuItem.fState = MFS.MFS_ENABLED
            pdfToImageMenuItem.hbmpItem = menuPdfToImage_Ptr

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, pdfToImageMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            ' Convert PDF To Docx Files
            If SelectedFileName <> "" Then
                menuPdfToDocx = Replace(GENERATE_FILE_DOCX, "<FileName>", SelectedFileName)
            End If

            currentIDM += 1 : IDM_DISPLAY_PDF_TO_DOCX = currentIDM
            Dim pdfToDocxMenuItem As New MENUITEMINFO()
            pdfToDocxMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            pdfToDocxMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            pdfToDocxMenuItem.wID = idCmdFirst + IDM_DISPLAY_PDF_TO_DOCX
            pdfToDocxMenuItem.fType = MFT.MFT_STRING
            pdfToDocxMenuItem.dwTypeData = menuPdfToDocx
            pdfToDocxMenuItem.fState = MFS.MFS_ENABLED
            pdfToDocxMenuItem.hbmpItem = menuPdfToDocx_Ptr

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, pdfToDocxMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            ' Extract Images
            currentIDM += 1 : IDM_DISPLAY_EXTRACT_IMAGES = currentIDM
            Dim extractImagesMenuItem As New MENUITEMINFO()
            extractImagesMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            extractImagesMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            extractImagesMenuItem.wID = idCmdFirst + IDM_DISPLAY_EXTRACT_IMAGES
            extractImagesMenuItem.fType = MFT.MFT_STRING
            extractImagesMenuItem.dwTypeData = menuPdfExtractImages
            ' No hbmpItem is set for this item or for Unlock, so both show text only.
            extractImagesMenuItem.fState = MFS.MFS_ENABLED

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, extractImagesMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            ' Add separator
            sep_menuItem = New MENUITEMINFO()
            sep_menuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            sep_menuItem.fMask = MIIM.MIIM_TYPE
            sep_menuItem.fType = MFT.MFT_SEPARATOR

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, sep_menuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            currentIDM += 1 : IDM_DISPLAY_UNLOCK = currentIDM
            Dim unlockMenuItem As New MENUITEMINFO()
            unlockMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            unlockMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            unlockMenuItem.wID = idCmdFirst + IDM_DISPLAY_UNLOCK
            unlockMenuItem.fType = MFT.MFT_STRING
            unlockMenuItem.dwTypeData = menuPdfUnlock
            unlockMenuItem.fState = MFS.MFS_ENABLED

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, unlockMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            ' Lock
            currentIDM += 1 : IDM_DISPLAY_LOCK = currentIDM
            Dim lockMenuItem As New MENUITEMINFO()
            lockMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            lockMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            lockMenuItem.wID = idCmdFirst + IDM_DISPLAY_LOCK
            lockMenuItem.fType = MFT.MFT_STRING
            lockMenuItem.dwTypeData = menuPdfLock
            lockMenuItem.fState = MFS.MFS_ENABLED
            lockMenuItem.hbmpItem = menuPdfLock_Ptr

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, lockMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            currentIDM += 1 : IDM_DISPLAY_SIGN = currentIDM
            Dim signMenuItem As New MENUITEMINFO()
            signMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            signMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            signMenuItem.wID = idCmdFirst + IDM_DISPLAY_SIGN
            signMenuItem.fType = MFT.MFT_STRING
            signMenuItem.dwTypeData = menuPdfSign
            signMenuItem.fState = MFS.MFS_ENABLED
            signMenuItem.hbmpItem = menuPdfSign_Ptr

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, signMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            currentIDM += 1 : IDM_DISPLAY_STAMP = currentIDM
            Dim stampMenuItem As New MENUITEMINFO()
            stampMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            stampMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            stampMenuItem.wID = idCmdFirst + IDM_DISPLAY_STAMP
            stampMenuItem.fType = MFT.MFT_STRING
            stampMenuItem.dwTypeData = menuPdfStamp
            stampMenuItem.fState = MFS.MFS_ENABLED
            stampMenuItem.hbmpItem = menuPdfStamp_Ptr

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, stampMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            currentIDM += 1 : IDM_DISPLAY_NUMBERING = currentIDM
            Dim numberingMenuItem As New MENUITEMINFO()
            numberingMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            numberingMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            numberingMenuItem.wID = idCmdFirst + IDM_DISPLAY_NUMBERING
            numberingMenuItem.fType = MFT.MFT_STRING
            numberingMenuItem.dwTypeData = menuPdfNumbering
            numberingMenuItem.fState = MFS.MFS_ENABLED
            numberingMenuItem.hbmpItem = menuPdfNumbering_Ptr

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, numberingMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            ' Bates
            currentIDM += 1 : IDM_DISPLAY_BATES = currentIDM
            Dim batesMenuItem As New MENUITEMINFO()
            batesMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            batesMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            batesMenuItem.wID = idCmdFirst + IDM_DISPLAY_BATES
            batesMenuItem.fType = MFT.MFT_STRING
            batesMenuItem.dwTypeData = menuPdfBates
            batesMenuItem.fState = MFS.MFS_ENABLED
            batesMenuItem.hbmpItem = menuPdfBates_Ptr

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, batesMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            ' Embed files
            currentIDM += 1 : IDM_DISPLAY_EMBED = currentIDM
            Dim embedMenuItem As New MENUITEMINFO()
            embedMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            embedMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            embedMenuItem.wID = idCmdFirst + IDM_DISPLAY_EMBED
            embedMenuItem.fType = MFT.MFT_STRING
            embedMenuItem.dwTypeData = menuPdfEmbed
            embedMenuItem.fState = MFS.MFS_ENABLED
            embedMenuItem.hbmpItem = menuPdfEmbed_Ptr

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, embedMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            ' Insert, Rotate, Organize pages
            currentIDM += 1 : IDM_DISPLAY_ORGANIZE = currentIDM
            Dim organizeMenuItem As New MENUITEMINFO()
            organizeMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            organizeMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            organizeMenuItem.wID = idCmdFirst + IDM_DISPLAY_ORGANIZE
            organizeMenuItem.fType = MFT.MFT_STRING
            organizeMenuItem.dwTypeData = menuPdfOrganize
            organizeMenuItem.fState = MFS.MFS_ENABLED
            organizeMenuItem.hbmpItem = menuPdfOrganize_Ptr

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, organizeMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            ' Merge
            currentIDM += 1 : IDM_DISPLAY_MERGE = currentIDM
            Dim mergeMenuItem As New MENUITEMINFO()
            mergeMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            mergeMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            mergeMenuItem.wID = idCmdFirst + IDM_DISPLAY_MERGE
            mergeMenuItem.fType = MFT.MFT_STRING
            mergeMenuItem.dwTypeData = menuPdfMerge
            mergeMenuItem.fState = MFS.MFS_ENABLED
            mergeMenuItem.hbmpItem = menuPdfMerge_Ptr

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, mergeMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            ' Split
            currentIDM += 1 : IDM_DISPLAY_SPLIT = currentIDM
            Dim splitMenuItem As New MENUITEMINFO()
            splitMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            splitMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            splitMenuItem.wID = idCmdFirst + IDM_DISPLAY_SPLIT
            splitMenuItem.fType = MFT.MFT_STRING
            splitMenuItem.dwTypeData = menuPdfSplit
            splitMenuItem.fState = MFS.MFS_ENABLED
            splitMenuItem.hbmpItem = menuPdfSplit_Ptr

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, splitMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            ' Print
            currentIDM += 1 : IDM_DISPLAY_PRINT = currentIDM
            Dim printMenuItem As New MENUITEMINFO()
            printMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            printMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            printMenuItem.wID = idCmdFirst + IDM_DISPLAY_PRINT
            printMenuItem.fType = MFT.MFT_STRING
            printMenuItem.dwTypeData = menuPrintPdf
            printMenuItem.fState = MFS.MFS_ENABLED
            printMenuItem.hbmpItem = menuPdfPrint_Ptr

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, printMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            ' View
            currentIDM += 1 : IDM_DISPLAY_VIEW = currentIDM
            Dim viewMenuItem As New MENUITEMINFO()
            viewMenuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            viewMenuItem.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_STRING Or MIIM.MIIM_BITMAP Or MIIM.MIIM_FTYPE
            viewMenuItem.wID = idCmdFirst + IDM_DISPLAY_VIEW
            viewMenuItem.fType = MFT.MFT_STRING
            viewMenuItem.dwTypeData = menuViewPdf
            viewMenuItem.fState = MFS.MFS_ENABLED
            viewMenuItem.hbmpItem = menuPdfView_Ptr
            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, viewMenuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If

            ' Add separator
            sep_menuItem = New MENUITEMINFO()
            sep_menuItem.cbSize = Convert.ToUInt32(Marshal.SizeOf(GetType(MENUITEMINFO)))
            sep_menuItem.fMask = MIIM.MIIM_TYPE
            sep_menuItem.fType = MFT.MFT_SEPARATOR

            If Not NativeMethods.InsertMenuItem(hMenu, iMenu, True, sep_menuItem) Then
                Return Marshal.GetHRForLastWin32Error()
            End If
        End If


        ' The reported count is the highest offset used plus one, because offsets start at 1 and
        ' the range counts from offset 0. A single PDF uses offsets 1 to 18 and returns 19, a
        ' single image returns 3, and any other selection returns 2.
        Return WinError.MAKE_HRESULT(WinError.SEVERITY_SUCCESS, 0, Convert.ToUInt32(currentIDM + 1))
    End Function

    Public Sub InvokeCommand(ByVal pici As System.IntPtr) Implements Win32.IContextMenu.InvokeCommand
        ' Get the command information.
        Dim ici As CMINVOKECOMMANDINFO = DirectCast(Marshal.PtrToStructure(pici, GetType(CMINVOKECOMMANDINFO)), CMINVOKECOMMANDINFO)

        ' Determines whether the command is identified by its offset or verb.
        ' There are two ways to identify commands:
        '   1) The command's verb string 
        '   2) The command's identifier offset
        If ici.cbSize = Marshal.SizeOf(GetType(CMINVOKECOMMANDINFOEX)) Then
            If (ici.fMask And CMIC.CMIC_MASK_UNICODE) <> 0 Then
                Dim iciex As CMINVOKECOMMANDINFOEX = DirectCast(Marshal.PtrToStructure(pici, GetType(CMINVOKECOMMANDINFOEX)), CMINVOKECOMMANDINFOEX)

            End If
        End If

        Dim actionType As enActionType = enActionType.PdfNone

        ' A verb string pointer has a nonzero high word and is not one of the offsets.
        If (ici.verb.ToInt64() >> 16) <> 0 Then
            ' A call by verb name, including the canonical name GetCommandString hands out,
            ' therefore fails with E_FAIL. Only numeric offsets are handled.
            Marshal.ThrowExceptionForHR(WinError.E_FAIL)
        End If

        ' Is the command invoked using our verb?
        If LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_SETTINGS Then
            actionType = enActionType.PdfSettings

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_SPLIT Then
            actionType = enActionType.PdfSplit

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_PRINT Then
            actionType = enActionType.PdfPrint

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_VIEW Then
            actionType = enActionType.PdfViewer

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_OCR Then
            actionType = enActionType.Ocr

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_ORGANIZE Then
            actionType = enActionType.PdfOrganize

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_MERGE Then
            actionType = enActionType.PdfMerge

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_STAMP Then
            actionType = enActionType.PdfStamp

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_SIGN Then
            actionType = enActionType.PdfSign

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_LOCK Then
            actionType = enActionType.PdfLock

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_UNLOCK Then
            actionType = enActionType.PdfUnlock

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_PDF_TO_DOCX Then
            actionType = enActionType.PdfToDocx

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_EXTRACT_IMAGES Then
            actionType = enActionType.PdfExtractImages

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_EMBED Then
            actionType = enActionType.PdfEmbed

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_BATES Then
            actionType = enActionType.PdfInsertBates

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_NUMBERING Then
            actionType = enActionType.PdfNumbering

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_PDF_TO_IMAGE Then
            actionType = enActionType.PdfToImage

        ElseIf LowWord(ici.verb.ToInt32()) = IDM_DISPLAY_PDF_TO_TEXT Then
            actionType = enActionType.PdfToText

        Else
            ' An offset that matches none of the fields fails the call before anything is
            ' launched.
            Marshal.ThrowExceptionForHR(WinError.E_FAIL)
        End If

        ' Every unmatched path has already thrown, so this test passes for each command that
        ' reaches it.
        If actionType <> enActionType.PdfNone Then
            OnExecuteMenuCommand(actionType, ici.hwnd)
        End If
    End Sub


    Public Sub GetCommandString(ByVal idCmd As UIntPtr, ByVal uFlags As UInteger, ByVal pReserved As System.IntPtr, ByVal pszName As StringBuilder, ByVal cchMax As UInteger) Implements Win32.IContextMenu.GetCommandString
        ' Only the Settings offset is answered. Any other idCmd returns normally without writing
        ' pszName.
        If idCmd.ToUInt32() = IDM_DISPLAY_SETTINGS Then
            Select Case CType(uFlags, GCS)
                Case GCS.GCS_VERBW
                    ' GCS_VERBW is an optional feature that enables a caller to discover the
                    ' canonical name for the verb passed in through idCommand.
                    If verbCanonicalName.Length > (cchMax - 1) Then
                        Marshal.ThrowExceptionForHR(WinError.STRSAFE_E_INSUFFICIENT_BUFFER)
                    Else
                        pszName.Clear()
                        pszName.Append(verbCanonicalName)
                    End If
                    Exit Select

                Case GCS.GCS_HELPTEXTW

                    If verbHelpText.Length > (cchMax - 1) Then
                        Marshal.ThrowExceptionForHR(WinError.STRSAFE_E_INSUFFICIENT_BUFFER)
                    Else
                        pszName.Clear()
                        pszName.Append(verbHelpText)
                    End If

                    Exit Select

                Case Else
                    ' if GetCommandString called with values other than the two defined above,
                    ' just return NOERROR instead of E_NOTIMPL.
                    Exit Select
            End Select
        End If
    End Sub

#End Region

End Class
