' Runs the add-in's commands: it takes the current Outlook selection, the open item or a folder,
' and turns items into PDF or other formats through the export helpers. For merges, appends and
' sticky PDFs it writes an XML job file (a DocumentProcess root with ConvertFile entries and a
' PDFFilePath) to the temp folder and starts the external conversion process with a pipe-separated
' argument string. subMain sets up the hidden forms and the license, and may start folder
' monitoring. subMonitorFolders fills colFolderMonitors with one cMonitoringFolder per configured
' folder. ProcessItemToDocument and SetAutoProcessFlag save each auto-processed item, then mark or
' delete it. The methods share fPopupMessage (needed by every file dialog), colFolderMonitors,
' objGlobalSettings, oua and blnStopProcessing, which the item loops check after each DoEvents;
' subEnd tears this state down.
Option Explicit On

Imports PeldeNor.EmailToPDFHelper
Imports PeldeNor.EmailToPDFHelper.mGlobal
Imports PeldeNor.EmailToPDFHelper.mFileFormats
Imports PeldeNor.EmailToPDFHelper.mWordAutomation
Imports PeldeNor.EmailToPDFHelper.mRedemption
Imports PeldeNor.EmailToPDFHelper.mInterProcess
Imports PeldeNor.EmailToPDFHelper.mFunctions
Imports PeldeNor.EmailToPDFHelper.mCommonCodes
Imports PeldeNor.EmailToPDFHelper.mOutlookCode
Imports PeldeNor.EmailToPDFHelper.mFileHandling
Imports PeldeNor.EmailToPDFHelper.mDeriveNameFromOutlookItem
Imports PeldeNor.EmailToPDFHelper.mLanguages
Imports Microsoft.Office.Interop

Public Module mMain

    ''' <summary>
    ''' Created when the module is first used; subMain only hides it and subEnd drops the reference.
    ''' Nothing else in this module shows it.
    ''' </summary>
    Public fSilent As New frmSilentClient
    ''' <summary>
    ''' Hidden host form whose OpenFileDialog1 and SaveFileDialog1 are used by OpenFileFromDisk and
    ''' SaveFileToDisk. It is created in subMain. Until then both helpers return without asking the
    ''' user, so MergeItemsInOnePDF and AppendToExistingPdfFile get no destination path and do
    ''' nothing.
    ''' </summary>
    Public fPopupMessage As frmPopupMessage
    ''' <summary>
    ''' Marker that SetAutoProcessFlag writes into BillingInformation of each auto-processed
    ''' MailItem that is kept rather than deleted, together with a completed flag status.
    ''' </summary>
    Public Const EPO_PROCESSED As String = "SavedAsPDF"

    ''' <summary>
    ''' Startup path. When no license XML is stored, subMarkItem(False) runs first. The method then
    ''' sets add-in mode, hides the silent form, creates the hidden popup form the file dialogs
    ''' depend on, and loads the license. Monitoring is touched only when blnEval is set after
    ''' subGetLicense. With blnRefresh, the existing monitors first lose their Items references. New
    ''' monitors are built only if at least one folder is configured.
    ''' </summary>
    Public Sub subMain(Optional blnRefresh As Boolean = False)
10:      On Error GoTo L0

20:      If objGlobalSettings.strLicenseXML = "" Then
30:          Call subMarkItem(False)
40:      End If

50:      blnAddinMode = True

60:      If fSilent IsNot Nothing Then
70:          fSilent.Hide()
80:      End If

90:      fPopupMessage = New frmPopupMessage()
100:     fPopupMessage.Visible = False

110:     Call subGetLicense()

120:     If blnEval Then

130:         If blnRefresh Then
140:             StopAutomatedMonitoring()
150:         End If

160:         If objGlobalSettings.objMonitoredFolders.dicList.Count > 0 Then
170:             Call subMonitorFolders()
180:         End If
200:     End If

210:     Exit Sub
' Reached from any failing step. Nothing after the failure runs, so an error while loading the
' license also leaves monitoring unstarted.
L0:
220:     Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.StartingPoint")
    End Sub

    ''' <summary>
    ''' Rebuilds the monitor list from objGlobalSettings. Nothing changes once IsTrialOver is true.
    ''' If the professional check fails, the existing colFolderMonitors is also left as it is.
    ''' Otherwise colFolderMonitors is replaced by a new empty Collection before any folder is
    ''' resolved, so old monitors are dropped even if none of the configured paths can be found.
    ''' </summary>
    Public Sub subMonitorFolders()
        Dim oufFolder As Outlook.MAPIFolder = Nothing
        Dim objMonitoredFolder As cMonitoredFolder
        '//
        '// review all the folders configured by the user
        '//
        On Error GoTo L1

        If Not IsTrialOver() Then
            If Not IsProfessionalFunctionalityAllowed(True) Then Exit Sub

            colFolderMonitors = New Collection()

            If objGlobalSettings.objMonitoredFolders.dicList.Count > 0 Then
                For Each objMonitoredFolder In objGlobalSettings.objMonitoredFolders.dicList.Values
                    ' funcFolderFromPath resolves the stored path to a live folder. A path that no
                    ' longer resolves is skipped without a message and gets no monitor.
                    oufFolder = funcFolderFromPath(objMonitoredFolder.strFolderPath, False)

                    If Not oufFolder Is Nothing Then
                        Call SetupFolderMonitoring(oufFolder)
                    End If
                Next
            End If
        End If
' Cleanup shared by the normal end and the error path: L1 reports the error and resumes here, so
' both references are cleared either way.
L0:
        oufFolder = Nothing
        objMonitoredFolder = Nothing
        Exit Sub
L1:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mMain.subMonitorFolders")
        Resume L0
    End Sub

    ''' <summary>
    ''' Registers one folder. It builds a cMonitoringFolder holding the folder's Items collection
    ''' and its path, then adds it to colFolderMonitors keyed by that path. It returns True when the
    ''' entry was added and False when no path could be found or the key already exists. It expects
    ''' subMonitorFolders to have created colFolderMonitors first.
    ''' </summary>
    Public Function SetupFolderMonitoring(oufFolder As Outlook.MAPIFolder) As Boolean
        On Error GoTo L1

        If Not oufFolder Is Nothing Then
            ' Reading FolderPath runs with errors suppressed. An empty result falls back to
            ' funcGetFullFolderPath with the current namespace before giving up.
            On Error Resume Next
            Dim strFolderPath As String = oufFolder.FolderPath

            Err.Clear()

            If strFolderPath = "" Then
                strFolderPath = CStr(funcGetFullFolderPath(oufFolder, ounCurrNameSpace))
            End If

            ' Without a path there is no key for the collection, so the folder is not monitored
            ' and the function returns its default, False.
            If strFolderPath = "" Then
                Exit Function
            End If

            Err.Clear()
            On Error GoTo L1

            Dim oInstance As New cMonitoringFolder
            With oInstance
                ' The instance holds the folder's Items collection; StopAutomatedMonitoring later
                ' clears this reference on each instance.
                .ouiMailItems = oufFolder.Items
                .strFolderPath = strFolderPath
            End With

            ' Collection.Add raises error 457 when the key is already present. A folder configured
            ' twice therefore keeps its first monitor and this call reports False. Only that error
            ' number produces False; after Add no other outcome changes the result.
            On Error Resume Next
            colFolderMonitors.Add(oInstance, strFolderPath)

            If Err.Number = 457 Then
                SetupFolderMonitoring = False
                Err.Clear()
            Else
                SetupFolderMonitoring = True
            End If
            oInstance = Nothing
        End If

        Exit Function
L1:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mMain.SetupFolderMonitoring")
    End Function

    ''' <summary>
    ''' Clears the Items reference of every registered monitor. The Collection object and its
    ''' entries stay in place until subMonitorFolders or RefreshMonitorMailFolders replaces it. Does
    ''' nothing when colFolderMonitors is Nothing or empty.
    ''' </summary>
    Public Sub StopAutomatedMonitoring()
        On Error GoTo L0

        If colFolderMonitors IsNot Nothing Then
            If colFolderMonitors.Count > 0 Then
                Dim cInstance As cMonitoringFolder
                For Each cInstance In colFolderMonitors
                    cInstance.ouiMailItems = Nothing
                    cInstance = Nothing
                Next
            End If
        End If

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mMain.StopAutomatedMonitoring")
    End Sub

    ''' <summary>
    ''' Shutdown sequence under Resume Next, so each step is attempted even if an earlier one fails.
    ''' Monitors are stopped before subKillOutlookObjects runs, because they hold Outlook Items
    ''' collections. The RDO session is shut down last and its loaded flag cleared with it.
    ''' </summary>
    Public Sub subEnd()
        On Error Resume Next

        fPopupMessage = Nothing
        fSilent = Nothing

        StopAutomatedMonitoring()

        objGlobalSettings = Nothing

        Call subKillOutlookObjects()
        Call subShutdownRdoSession(True)
        RedemptionLoaded = Nothing

        Err.Clear()
    End Sub

    ''' <summary>
    ''' Builds an automatic file name from a monitored folder's settings. strName1 to strName5
    ''' select up to five item values, each read with GetValueFromItem. They are joined by four
    ''' separators mapped through GetSeparatorSymbol, and the result passes through
    ''' GetValidWindowsFileName. Empty parts keep their separators: with parts "Quote" and "Sales",
    ''' three empty parts and every separator mapped to "-", the text before cleaning is
    ''' "Quote-Sales---". Returns Nothing after reporting an error.
    ''' </summary>
    Public Function GetAutoDefaultNameForDocument(ouiItem As Object, objMonitoredFolder As cMonitoredFolder) As String
        On Error GoTo L0

        Dim strName1 As String = objMonitoredFolder.strName1
        Dim strName2 As String = objMonitoredFolder.strName2
        Dim strName3 As String = objMonitoredFolder.strName3
        Dim strName4 As String = objMonitoredFolder.strName4
        Dim strName5 As String = objMonitoredFolder.strName5
        Dim strSeparator As String = objMonitoredFolder.strSeparator
        Dim strSeparator2 As String = objMonitoredFolder.strSeparator2
        Dim strSeparator3 As String = objMonitoredFolder.strSeparator3
        Dim strSeparator4 As String = objMonitoredFolder.strSeparator4

        strSeparator = GetSeparatorSymbol(strSeparator)
        strSeparator2 = GetSeparatorSymbol(strSeparator2)
        strSeparator3 = GetSeparatorSymbol(strSeparator3)
        strSeparator4 = GetSeparatorSymbol(strSeparator4)

        Dim part1 As String = GetValueFromItem(ouiItem, strName1)
        Dim part2 As String = GetValueFromItem(ouiItem, strName2)
        Dim part3 As String = GetValueFromItem(ouiItem, strName3)
        Dim part4 As String = GetValueFromItem(ouiItem, strName4)
        Dim part5 As String = GetValueFromItem(ouiItem, strName5)

        ' The order is fixed: the first separator always sits between part1 and part2, the second
        ' between part2 and part3, and so on.
        Dim strBuild As String = part1 & strSeparator & part2 & strSeparator2 & part3 & strSeparator3 & part4 & strSeparator4 & part5

        GetAutoDefaultNameForDocument = GetValidWindowsFileName(strBuild)

        Exit Function
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "MSOffice.GetAutoDefaultNameForDocument")
    End Function


    ''' <summary>
    ''' Merges one item, an Outlook Selection or an Items collection into one PDF. It settles the
    ''' destination path and converts each item into a temporary file (or a .msg copy). Each result
    ''' is recorded as a ConvertFile entry in an XML job, which is saved to the temp folder and
    ''' handed to the external process with mode flags. The merge itself happens in that process;
    ''' this method returns once it is launched. blnStopProcessing ends the item loops early, but
    ''' the partial job is still written and launched.
    ''' </summary>
    Public Sub MergeItemsInOnePDF(ouiItems As Object, intPdfType As enPDFExportMode, blnForward As Boolean, Optional blnAppendToExistingPDF As Boolean = False, Optional strExistingPDFPath As String = "", _
                                  Optional blnAdvancedMode As Boolean = False, Optional ByVal strFolderName As String = "", Optional intPDFTypeChild As enPDFExportMode = enPDFExportMode.MergedAttachments)
        On Error GoTo L4
        Dim xmlDoc As System.Xml.XmlDocument = Nothing
        Dim xelRoot As System.Xml.XmlElement = Nothing
        Dim xelBrand As System.Xml.XmlNode = Nothing
        Dim xelBrandName As System.Xml.XmlNode = Nothing

        Dim strXmlFilePath As String
        Dim strTempFolderName As String
        Dim strTempDOCXFolderName As String
        Dim ouiAttachments As Object = Nothing
        Dim ouiItem As Object = Nothing

        Dim strTempSingleDOCXFilePath As String
        Dim strSingleExportedPDFFilePath As String
        Dim strSubject As String = ""

        Dim lCount As Integer

        Dim lIndex As Integer
        Dim strPDFFilePath As String = ""
        Dim strDefaultFileName As String = ""
        Dim blnDeleteTOFile As Boolean
        Dim lCheckedCount As Integer
        Dim strTempAttFolder As String

        Dim formOrder As New frmOrder
        Dim lvItem As ListViewItem
        Dim strTempEpoFolder As String = ""
        Dim strTempEpoSubFolder As String = ""
        Dim objAttachments As Object = Nothing
        Dim Ft As fBatchMerge = Nothing

        ' Destination choice. When not forwarding and appending, strExistingPDFPath is used, or
        ' the user picks an existing PDF and the method stops if that file is in use. When not
        ' forwarding and not appending, a save dialog suggests strFolderName. When forwarding, the
        ' user names the file in an InputBox and it is placed in the temp folder. An empty answer,
        ' including Cancel, ends the method.
        If Not blnForward Then
            If blnAppendToExistingPDF Then
                If strExistingPDFPath = "" Then
                    strPDFFilePath = OpenFileFromDisk("Portable Document (*.pdf)|*.pdf")

                    If IsFileInUse(strPDFFilePath) Then
                        Call subSendMessage("The chosen PDF file '" & strPDFFilePath & "' is already in used by another process. Close the program using it and try again.")
                        Exit Sub
                    End If
                Else
                    strPDFFilePath = strExistingPDFPath
                End If
            Else
                ' blnDeleteTOFile is False on every path through this method, so its field on the
                ' command line is always 0.
                blnDeleteTOFile = False
                strPDFFilePath = AskForFilePathToSave(wdFormatPDF, strFolderName)

                Dim strFinalPDFpath As String = fncClearEndSlash(strPDFFilePath) & GetExtensionFromFormatIndex(wdFormatPDF)
            End If
        Else
            Dim strUserPDFFileName As String = ""
            ' Worked example: three selected items and a random draw of 457 give
            ' "MergedDocuments3_457". This is only the suggestion shown in the InputBox and, in
            ' advanced mode, in the order dialog's name box.
            strDefaultFileName = "MergedDocuments" & ouiItems.Count & "_" & GetRandom(100, 999)
            strUserPDFFileName = InputBox("Specify a name for the final Pdf file", "Enter a name", strDefaultFileName)

            If strUserPDFFileName = "" Then
                Exit Sub
            End If

            strTempEpoFolder = fncClearEndSlash(GetWindowsTempEpoFolder())
            strPDFFilePath = strTempEpoFolder & "\" & strUserPDFFileName
        End If

        ' The path is normalised for the PDF format here. This form is written into the job's
        ' PDFFilePath element.
        If strPDFFilePath <> "" Then
            strPDFFilePath = GetFilePathWithoutExtension(strPDFFilePath, wdFormatPDF)
        End If

        ' Per-item intermediate files go under this temp subfolder. It is deleted whenever the
        ' user cancels the order dialog or checks no items.
        strTempEpoSubFolder = fncClearEndSlash(GetWindowsTempEpoSubFolder())

        If strPDFFilePath <> "" Then
            xmlDoc = New System.Xml.XmlDocument()
            xelRoot = xmlDoc.CreateElement("DocumentProcess")

            Dim intPDFTypeMerge As enPDFExportMode

            ' Picks the mode used for each item's conversion. When the outer mode is
            ' MergedAttachments, a different child mode replaces it; any other outer mode is used
            ' as is. Example: CombineEmailsToPdfPortfolio passes MergedAttachments with child
            ' CombineIntoDocx, so every item is converted as CombineIntoDocx. A child of
            ' MergedAttachments keeps MergedAttachments.
            If intPdfType = enPDFExportMode.MergedAttachments And intPDFTypeChild <> enPDFExportMode.MergedAttachments Then
                intPDFTypeMerge = intPDFTypeChild
            ElseIf intPdfType = enPDFExportMode.MergedAttachments Then
                intPDFTypeMerge = enPDFExportMode.MergedAttachments
            Else
                intPDFTypeMerge = intPdfType
            End If

            ' A Selection or an Items collection is walked by index from 1. Any other object is
            ' treated as a single Outlook item in the Else branch.
            If TypeOf ouiItems Is Outlook.Selection Or TypeOf ouiItems Is Outlook.Items Then

                ouiAttachments = ouiItems

                If Not ouiAttachments Is Nothing Then
                    lCount = ouiAttachments.Count
                    strTempFolderName = "Documents_" & GenerateGUID()

                    ' Above 10000 items the user is asked. Yes caps the run at the first 10000
                    ' items; No keeps the full count.
                    If lCount > 10000 Then
                        Dim iAns As MsgBoxResult
                        iAns = MsgBox(LANG_LIMIT_REACHED, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Email to PDF for Outlook")

                        If iAns = MsgBoxResult.Yes Then
                            lCount = 10000
                        End If
                    End If

                    If lCount > 0 Then
                        Ft = New fBatchMerge()
                        Ft.Show()

                        ' Advanced mode makes two passes. The first lists every item in frmOrder,
                        ' keyed by EntryID and showing subject, an icon from the message class and
                        ' the received time, all checked. Each COM item is released straight away,
                        ' so only EntryIDs are kept while the dialog is open.
                        If blnAdvancedMode Then
                            Dim Iname As String = ""
                            Dim cIcon As String = ""

                            Ft.pb.Maximum = lCount

                            For lIndex = 1 To lCount
                                Application.DoEvents()

                                If blnStopProcessing Then Exit For

                                Ft.pb.Value = lIndex
                                ouiItem = ouiAttachments.Item(lIndex)

                                strSubject = ouiItem.Subject

                                Iname = ouiItem.EntryID
                                cIcon = GetIconForOutlookItem(UCase(fNZ(ouiItem.MessageClass, VariantType.Char)))

                                Dim crTime As String = ouiItem.CreationTime
                                formOrder.lvFiles.SmallImageList = formOrder.il16
                                lvItem = formOrder.lvFiles.Items.Add(Iname, strSubject, cIcon)
                                lvItem.SubItems.Add(GetReceivedTimeFromItem(ouiItem))
                                lvItem.Checked = True

                                ReleaseCOM(ouiItem, True)
                                ouiItem = Nothing
                            Next

                            formOrder.lblFiles.Text = "Total Emails (" & CStr(lCount) & ")"
                            formOrder.blnEmailsChoice = True
                            formOrder.blnForward = blnForward
                            formOrder.colFile.Text = "Email"
                            formOrder.colReceived.Text = "Received Time"

                            If blnForward Then
                                formOrder.txtOnePDFName.Text = strDefaultFileName
                                formOrder.txtOnePDFName.Visible = True
                                formOrder.lblOnePDFName.Visible = True
                            End If

                            If Not formOrder Is Nothing Then
                                ' After OK, the checked entries are processed in the list's
                                ' checked order. For each one, the whole collection is rescanned
                                ' for the matching EntryID, so the cost is checked × total items:
                                ' 50 checked out of 200 means up to 10000 item fetches.
                                If formOrder.ShowDialog() = DialogResult.OK Then
                                    If formOrder.lvFiles.CheckedItems.Count > 0 Then
                                        ' When forwarding, the name typed in the order dialog
                                        ' replaces the earlier one, and the temp-folder path is
                                        ' rebuilt and normalised again.
                                        If blnForward Then
                                            strDefaultFileName = formOrder.txtOnePDFName.Text
                                            strPDFFilePath = strTempEpoFolder & "\" & strDefaultFileName

                                            If strPDFFilePath <> "" Then
                                                strPDFFilePath = GetFilePathWithoutExtension(strPDFFilePath, wdFormatPDF)
                                            End If
                                        End If

                                        Ft.pb.Maximum = formOrder.lvFiles.CheckedItems.Count

                                        For Each lvItem In formOrder.lvFiles.CheckedItems
                                            Application.DoEvents()

                                            If blnStopProcessing Then Exit For

                                            lCheckedCount = lCheckedCount + 1
                                            Iname = lvItem.Name

                                            Ft.pb.Value = lCheckedCount

                                            For lIndex = 1 To lCount
                                                Application.DoEvents()

                                                If blnStopProcessing Then Exit For

                                                ouiItem = ouiAttachments.Item(lIndex)

                                                If ouiItem.EntryID = Iname Then
                                                    ' The suffix is the checked position, not the item's
                                                    ' index. The third checked item gets
                                                    ' "Documents_<GUID>3", so temp names and XML entries
                                                    ' follow the list order.
                                                    strTempDOCXFolderName = strTempFolderName & CStr(lCheckedCount)
                                                    strTempSingleDOCXFilePath = fncClearEndSlash(strTempEpoSubFolder) & "\" & GetValidWindowsFileName(strTempDOCXFolderName)
                                                    strTempSingleDOCXFilePath = fncClearEndSlash(strTempSingleDOCXFilePath)

                                                    strTempAttFolder = ""
                                                    strSingleExportedPDFFilePath = mExportToWordDocuments.SaveDocumentFromSpecfiedPath(ouiItem, strTempSingleDOCXFilePath, wdFormatPDF, False, False, False, False, True, strTempAttFolder, intPDFTypeMerge, False, Nothing)
                                                    strSubject = "Email " & CStr(lCheckedCount) & ": " & GetFileName50characters(ouiItem.Subject)

                                                    ' Each ConvertFile entry carries the format, the
                                                    ' file produced for the item, its temp destination,
                                                    ' the attachment temp folder and a subject shortened
                                                    ' by GetFileName50characters with an "Email n:"
                                                    ' prefix.
                                                    xelBrand = xelRoot.AppendChild(xmlDoc.CreateElement("ConvertFile"))
                                                    xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("Format"))
                                                    xelBrandName.InnerText = wdFormatPDF
                                                    xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("SourceFile"))
                                                    xelBrandName.InnerText = strSingleExportedPDFFilePath
                                                    xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("DestinationFile"))
                                                    xelBrandName.InnerText = fncClearEndSlash(strTempSingleDOCXFilePath)

                                                    xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("AttachmentTempFolder"))
                                                    xelBrandName.InnerText = strTempAttFolder

                                                    xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("Subject"))
                                                    xelBrandName.InnerText = strSubject
                                                End If

                                                ReleaseCOM(ouiItem, True)
                                                ouiItem = Nothing
                                            Next
                                        Next
                                    Else
                                        ' No item checked: the progress form closes, the temp
                                        ' folders are removed (the forward folder only when
                                        ' forwarding) and no job is launched. A cancelled dialog
                                        ' below takes the same route.
                                        Ft.Close()
                                        Ft = Nothing

                                        subDeleteTempFilesFolder(strTempEpoSubFolder)

                                        If blnForward Then
                                            subDeleteTempFilesFolder(strTempEpoFolder)
                                        End If

                                        Exit Sub
                                    End If
                                Else
                                    Ft.Close()
                                    Ft = Nothing

                                    subDeleteTempFilesFolder(strTempEpoSubFolder)

                                    If blnForward Then
                                        subDeleteTempFilesFolder(strTempEpoFolder)
                                    End If

                                    Exit Sub
                                End If
                            Else
                                ' Reached only if the order form reference is gone. Temp folders
                                ' are removed and the method ends without a job.
                                subDeleteTempFilesFolder(strTempEpoSubFolder)

                                If blnForward Then
                                    subDeleteTempFilesFolder(strTempEpoFolder)
                                End If

                                Exit Sub
                            End If

                            formOrder = Nothing
                        Else
                            ' Plain mode converts every item in collection order, with the item
                            ' index used both as the temp-name suffix and in the "Email n:"
                            ' subject.
                            Ft.pb.Maximum = lCount

                            For lIndex = 1 To lCount
                                Application.DoEvents()

                                If blnStopProcessing Then Exit For

                                Ft.lblWarning.Text = "Reading item #" & CStr(lIndex) & " of " & CStr(lCount)
                                Ft.pb.Value = lIndex
                                ouiItem = ouiAttachments.Item(lIndex)

                                strTempDOCXFolderName = strTempFolderName & CStr(lIndex)
                                strTempSingleDOCXFilePath = fncClearEndSlash(strTempEpoSubFolder) & "\" & GetValidWindowsFileName(strTempDOCXFolderName)
                                strTempSingleDOCXFilePath = fncClearEndSlash(strTempSingleDOCXFilePath)

                                strTempAttFolder = ""

                                ' With a MsgNative child, the item is saved as a .msg via
                                ' SaveAsMsgfile and DestinationFile is left empty.
                                ' AttachmentTempFolder then carries the item's attachment count
                                ' instead of a folder path, for example "2" for a mail with two
                                ' attachments.
                                If intPDFTypeChild = enPDFExportMode.MsgNative Then
                                    strSingleExportedPDFFilePath = SaveAsMsgfile(ouiItem, strTempSingleDOCXFilePath)
                                    strTempSingleDOCXFilePath = ""

                                    objAttachments = ouiItem.Attachments

                                    If Not objAttachments Is Nothing Then
                                        strTempAttFolder = objAttachments.Count
                                    End If

                                    ReleaseCOM(objAttachments, True)
                                    objAttachments = Nothing

                                Else
                                    strSingleExportedPDFFilePath = mExportToWordDocuments.SaveDocumentFromSpecfiedPath(ouiItem, strTempSingleDOCXFilePath, wdFormatPDF, False, False, False, False, True, strTempAttFolder, intPDFTypeMerge, False, Nothing)
                                End If

                                strSubject = "Email " & CStr(lIndex) & ": " & GetFileName50characters(ouiItem.Subject)

                                xelBrand = xelRoot.AppendChild(xmlDoc.CreateElement("ConvertFile"))

                                xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("Format"))
                                xelBrandName.InnerText = wdFormatPDF
                                xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("SourceFile"))
                                xelBrandName.InnerText = strSingleExportedPDFFilePath
                                xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("DestinationFile"))
                                xelBrandName.InnerText = fncClearEndSlash(strTempSingleDOCXFilePath)

                                xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("AttachmentTempFolder"))
                                xelBrandName.InnerText = strTempAttFolder

                                xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("Subject"))
                                xelBrandName.InnerText = strSubject
                                ReleaseCOM(ouiItem, True)
                                ouiItem = Nothing

                                ReleaseCOM(objAttachments, True)
                                objAttachments = Nothing
                            Next
                        End If

                        Ft.Close()
                        Ft = Nothing
                    End If
                End If

            Else
                ' A single item gets one GUID-based temp name with no index suffix. The fourth
                ' Boolean argument to SaveDocumentFromSpecfiedPath is True here, where the list
                ' branches pass False.
                strTempFolderName = "Documents_" & GenerateGUID()

                ouiItem = ouiItems

                strTempSingleDOCXFilePath = fncClearEndSlash(strTempEpoSubFolder) & "\" & GetValidWindowsFileName(strTempFolderName)
                strTempSingleDOCXFilePath = fncClearEndSlash(strTempSingleDOCXFilePath)

                strTempAttFolder = ""

                strSingleExportedPDFFilePath = mExportToWordDocuments.SaveDocumentFromSpecfiedPath(ouiItem, strTempSingleDOCXFilePath, wdFormatPDF, False, False, False, True, True, strTempAttFolder, intPDFTypeMerge, False, Nothing)
                strSubject = "Email : " & GetFileName50characters(ouiItem.Subject)

                xelBrand = xelRoot.AppendChild(xmlDoc.CreateElement("ConvertFile"))
                xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("Format"))
                xelBrandName.InnerText = wdFormatPDF

                xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("SourceFile"))
                xelBrandName.InnerText = strSingleExportedPDFFilePath

                xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("DestinationFile"))
                xelBrandName.InnerText = fncClearEndSlash(strTempSingleDOCXFilePath)

                xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("AttachmentTempFolder"))
                xelBrandName.InnerText = strTempAttFolder

                xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("Subject"))
                xelBrandName.InnerText = strSubject

                ReleaseCOM(ouiItem, True)
                ouiItem = Nothing
            End If

            ' PDFFilePath is appended after all ConvertFile entries, so it is always the root's
            ' last child.
            xelBrand = xelRoot.AppendChild(xmlDoc.CreateElement("PDFFilePath"))
            xelBrand.InnerText = strPDFFilePath

            xmlDoc.AppendChild(xelRoot)

            ' The job file gets seven random characters plus ".xml" in the temp folder, so
            ' concurrent jobs do not share a file name.
            strXmlFilePath = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"

            ' A failed save is swallowed. The FileExists check below then stops the launch, so no
            ' process starts without a job file.
            On Error Resume Next
            xmlDoc.Save(strXmlFilePath)
            Err.Clear()

            If My.Computer.FileSystem.FileExists(strXmlFilePath) Then
                ' Fields: job path, forward flag, mode, literal 1, append flag, delete flag,
                ' advanced flag, child mode, then a trailing separator. CInt on a Boolean gives -1
                ' for True and 0 for False. A forwarded, non-advanced merge therefore sends -1 in
                ' the second field and 0 in the seventh.
                subExecute("PeldeNor.EmailToPDFProcess", EncodeFriendlyCommandParameter(strXmlFilePath) & "|" & CInt(blnForward) & "|" & CInt(intPdfType) & "|1|" & CInt(blnAppendToExistingPDF) & "|" & CInt(blnDeleteTOFile) & "|" & CInt(blnAdvancedMode) & "|" & CInt(intPDFTypeChild) & "|", "")
            End If

            xmlDoc = Nothing
            xelRoot = Nothing
            xelBrandName = Nothing
            xelBrand = Nothing

            ReleaseCOM(ouiAttachments, True)
            ouiAttachments = Nothing
        End If

        Exit Sub
' After the error is reported, the progress form is closed if it is still open.
L4:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.MergeItemsInOnePDF")
        If Ft IsNot Nothing Then Ft.Close()
    End Sub

    ''' <summary>
    ''' Shows fPopupMessage's open dialog with the given filter and an empty starting name. Returns
    ''' the chosen path, or an empty string on Cancel. Returns Nothing without showing anything when
    ''' subMain has not yet created fPopupMessage.
    ''' </summary>
    Public Function OpenFileFromDisk(strFilter As String) As String
        On Error GoTo L0

        Dim strFileName As String = ""

        If fPopupMessage Is Nothing Then
            Exit Function
        End If

        fPopupMessage.OpenFileDialog1.Filter = strFilter
        fPopupMessage.OpenFileDialog1.FileName = ""

        If fPopupMessage.OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            strFileName = fPopupMessage.OpenFileDialog1.FileName
        End If

        Return strFileName
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileOI.OpenFileFromDisk")
    End Function

    ''' <summary>
    ''' Asks for a PDF destination through SaveFileToDisk, with filename as the suggested name. The
    ''' result is whatever SaveFileToDisk returns, including no path on Cancel.
    ''' </summary>
    Public Function AskForFilePathToSave(ByVal intFormatIndex As Integer, Optional filename As String = "") As String
        Dim strFilePath As String = ""
        On Error GoTo L0

        strFilePath = SaveFileToDisk(" Adobe Portable (*.pdf)|*.pdf", filename)

        Return strFilePath
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileOI.OpenFileFromDisk")
    End Function

    ''' <summary>
    ''' Shows the save dialog, retrying while the chosen name cannot be read back. Returns the
    ''' chosen path, or no path on Cancel, on a missing form or dialog, or after repeated failures.
    ''' Other errors go to the global handler.
    ''' </summary>
    Public Function SaveFileToDisk(strFilter As String, Optional filename As String = "") As String
        On Error GoTo L9

        Dim strFilePath As String
        Dim intNumOfAttempts As Integer

        If fPopupMessage Is Nothing Then
            Exit Function
        End If

        If fPopupMessage.SaveFileDialog1 Is Nothing Then
            Exit Function
        End If

        strFilePath = ""
        intNumOfAttempts = 0

        Do
            fPopupMessage.SaveFileDialog1.Filter = strFilter
            fPopupMessage.SaveFileDialog1.FileName = filename

            On Error Resume Next
            ' Retry trace for error 5 when reading FileName: the attempt counter goes 0→1, 1→2 and
            ' 2→3, each time with a "too long" warning and a new dialog. A fourth failure, with
            ' the counter at 3, jumps to L1. At most four dialogs are shown.
            If fPopupMessage.SaveFileDialog1.ShowDialog() = DialogResult.OK Then

                On Error Resume Next
                strFilePath = fPopupMessage.SaveFileDialog1.FileName

                If Err.Number = 5 Then
                    If intNumOfAttempts <= 2 Then
                        Err.Clear()
                        intNumOfAttempts = intNumOfAttempts + 1
                        MsgBox(filename & vbNewLine & vbNewLine & "Path is too long. Try with a shorter name.", vbExclamation)
                    Else
                        GoTo L1
                    End If
                Else
                    GoTo L4
                End If
            Else
                GoTo L6
            End If
        Loop

' Final failure after the retries: the error text is shown and the function returns without a
' path.
L1:     MsgBox("Cannot Output because of the following error:" & vbNewLine & Err.Description, vbCritical)

        Err.Clear()
        Exit Function
' Any other pending error from the read goes to the global handler. With none, control falls into
' L6 and the path is returned. L6 is also reached directly on Cancel, with strFilePath still
' empty.
L4:
        If Err.Number <> 0 Then GoTo L9
L6:
        Err.Clear()
        SaveFileToDisk = strFilePath

        Exit Function
L9:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileOI.SaveFileToDisk")
    End Function

    ''' <summary>
    ''' Clears and drops the current monitor collection, then rebuilds it from settings when at
    ''' least one folder is configured. With no folders configured, colFolderMonitors stays Nothing,
    ''' which StopAutomatedMonitoring and SetupFolderMonitoring's caller both handle by doing
    ''' nothing.
    ''' </summary>
    Public Sub RefreshMonitorMailFolders()

        On Error Resume Next

        If colFolderMonitors IsNot Nothing Then
            colFolderMonitors.Clear()
        End If

        Err.Clear()

        On Error GoTo L0

        colFolderMonitors = Nothing

        If objGlobalSettings.objMonitoredFolders.dicList.Count > 0 Then
            Call subMonitorFolders()
        End If

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.RefreshMonitorMailFolders")
    End Sub

    ''' <summary>
    ''' Hands one attachment file to the external process with the "StickyPDF" command, naming the
    ''' owning item by EntryID and its folder's StoreID. The item is saved first with errors
    ''' ignored, and the method stops with a message when the item has no parent folder. Each launch
    ''' needs a non-empty EntryID and StoreID plus an existing file or folder; otherwise nothing is
    ''' launched and no message is shown.
    ''' </summary>
    Public Sub ConvertToPdf(ByVal strFile As String, strAttachmentName As String, ByRef ouiItem As Object, ByVal intPDFType As enPDFExportMode, ByVal strAttachmentFolderPath As String)
        On Error GoTo L0

        Dim strOID As String = ""
        Dim strStoreID As String = ""
        Dim ouiFolder As Object = Nothing
        Dim strParams As String = ""
        Dim strReorderFilePath As String = ""
        Dim strXMLSaveToOutlookProcess As String = ""

        On Error Resume Next
        ouiItem.Save()

        Err.Clear()
        On Error GoTo L0

        strOID = Trim(ouiItem.EntryID)

        ' Resume Next covers only the Parent lookup. Later failures reach L0.
        On Error Resume Next
        ' Resume Next covers the Parent lookup only so that a missing parent reaches the explicit
        ' message below instead of the global handler.
        ouiFolder = ouiItem.Parent

        If ouiFolder Is Nothing Then
            MsgBox("Can't get a reference to the Parent Outlook folder")

            Exit Sub
        End If

        Err.Clear()
        On Error GoTo L0

        strStoreID = ouiFolder.StoreID

        ' Files flagged by IsWordUnfriendlyFileFormat are first unpacked by
        ' ExtractFilesFromMsgEmlZipAttachment. An empty result launches nothing. In Undefined mode
        ' the result is used as a file path; in other modes it is text for ReorderList.txt and the
        ' attachment folder is sent instead.
        If IsWordUnfriendlyFileFormat(strFile) Then
            strXMLSaveToOutlookProcess = ExtractFilesFromMsgEmlZipAttachment(strAttachmentName, strFile, strAttachmentFolderPath, intPDFType, True, False)

            If strXMLSaveToOutlookProcess <> "" Then
                If intPDFType = enPDFExportMode.Undefined Then
                    If strOID <> "" And strStoreID <> "" And My.Computer.FileSystem.FileExists(strXMLSaveToOutlookProcess) Then
                        ' Argument shape: "StickyPDF|<encoded path>|<EntryID>|<StoreID>|<mode
                        ' number>|<encoded attachment name>||". The enum is concatenated as its
                        ' numeric value.
                        strParams = "StickyPDF|" & EncodeFriendlyCommandParameter(strXMLSaveToOutlookProcess) & "|" & strOID & "|" & strStoreID & "|" & intPDFType & "|" & EncodeFriendlyCommandParameter(strAttachmentName) & "||"
                        subExecute("PeldeNor.EmailToPDFProcess", strParams, "")
                    End If
                Else
                    ' The text from the extraction is written to ReorderList.txt in the attachment
                    ' folder, replacing any earlier copy because append is False.
                    ' SeparateAttMsgEml mode skips this file but still sends the folder.
                    strReorderFilePath = fncClearEndSlash(strAttachmentFolderPath) & "\ReorderList.txt"

                    If intPDFType <> enPDFExportMode.SeparateAttMsgEml Then
                        My.Computer.FileSystem.WriteAllText(strReorderFilePath, strXMLSaveToOutlookProcess, False)
                    End If

                    If strOID <> "" And strStoreID <> "" And My.Computer.FileSystem.DirectoryExists(strAttachmentFolderPath) Then
                        strParams = "StickyPDF|" & EncodeFriendlyCommandParameter(strAttachmentFolderPath) & "|" & strOID & "|" & strStoreID & "|" & intPDFType & "|" & EncodeFriendlyCommandParameter(strAttachmentName) & "||"
                        subExecute("PeldeNor.EmailToPDFProcess", strParams, "")
                    End If
                End If
            End If

        Else
            ' Other files are passed as they are, provided the file exists on disk.
            If strOID <> "" And strStoreID <> "" And My.Computer.FileSystem.FileExists(strFile) Then
                strParams = "StickyPDF|" & EncodeFriendlyCommandParameter(strFile) & "|" & strOID & "|" & strStoreID & "|" & intPDFType & "|" & EncodeFriendlyCommandParameter(strAttachmentName) & "||"
                subExecute("PeldeNor.EmailToPDFProcess", strParams, "")
            End If

        End If

        ReleaseCOM(ouiFolder, True)
        ouiFolder = Nothing

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.ConvertToPdf")
    End Sub

    ''' <summary>
    ''' Picks the append target. In an explorer window, one selected item is used by itself and
    ''' several are passed as the whole Selection; otherwise the open inspector's item is used.
    ''' AppendToExistingPdfFile then asks for the PDF. With nothing selected nothing happens.
    ''' Explorer and inspector references go through ReleaseCOM only when intOutlookVersion is above
    ''' 14; otherwise only the variables are cleared.
    ''' </summary>
    Public Sub AddToExistingPdfFile(ByVal intPDFType As enPDFExportMode)
        On Error GoTo L0

        If Not IsValidCall() Then Exit Sub

        Dim ouiItem As Object = Nothing
        Dim ouiExplorer As Outlook.Explorer = Nothing
        Dim ouiWindowInspector As Outlook.Inspector = Nothing
        Dim ouiSelection As Outlook.Selection = Nothing

        If IsExplorerWindow() Then
            ' Resume Next set here stays in force for the rest of the method, so later failures do
            ' not reach L0.
            On Error Resume Next
            ouiExplorer = oua.ActiveExplorer
            ouiSelection = ouiExplorer.Selection

            If ouiSelection.Count > 0 Then
                If ouiSelection.Count = 1 Then
                    ouiItem = ouiSelection(1)
                Else
                    ouiItem = ouiSelection
                End If

                Err.Clear()
            End If
        Else
            On Error Resume Next
            ouiWindowInspector = oua.ActiveInspector

            If ouiWindowInspector.CurrentItem IsNot Nothing Then
                ouiItem = ouiWindowInspector.CurrentItem
                Err.Clear()
            End If
        End If

        If ouiItem IsNot Nothing Then
            Call AppendToExistingPdfFile(ouiItem, intPDFType)
        End If

        ReleaseCOM(ouiItem, True)
        ouiItem = Nothing

        If intOutlookVersion > 14 Then
            ReleaseCOM(ouiWindowInspector, True)
        End If
        ouiWindowInspector = Nothing

        ReleaseCOM(ouiSelection, True)
        ouiSelection = Nothing

        If intOutlookVersion > 14 Then
            ReleaseCOM(ouiExplorer, True)
        End If
        ouiExplorer = Nothing

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.AddToExistingPdfFile")
    End Sub

    ''' <summary>
    ''' Saves the item in Outlook's .msg format next to the given base path. For example, a base of
    ''' "Documents_ab3c9xq1" gives "Documents_ab3c9xq1.msg", which is returned. Returns Nothing
    ''' after reporting an error.
    ''' </summary>
    Public Function SaveAsMsgfile(ouiItem As Object, strTempPDFFilePath As String) As String
        On Error GoTo L0

        Dim strTempDOCXPDFFilePath As String = ""

        strTempDOCXPDFFilePath = strTempPDFFilePath & ".msg"

        Call ouiItem.SaveAs(strTempDOCXPDFFilePath, Outlook.OlSaveAsType.olMSG)

        Return strTempDOCXPDFFilePath
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.SaveAsMsgfile")
    End Function

    ''' <summary>
    ''' Builds an append job for an existing PDF the user picks. If that file is in use, a message
    ''' is shown and the method stops; Cancel leaves no path and nothing happens. Items become
    ''' ConvertFile entries as in MergeItemsInOnePDF, but temp files go straight into the temp
    ''' folder and names use seven random characters instead of a GUID. The job is always sent as
    ''' not forwarded, with the append field set.
    ''' </summary>
    Public Sub AppendToExistingPdfFile(ByVal ouiItems As Object, intPDFType As enPDFExportMode)
        On Error GoTo L1

        Dim xmlDoc As System.Xml.XmlDocument = Nothing
        Dim xelRoot As System.Xml.XmlElement = Nothing
        Dim xelBrand As System.Xml.XmlNode = Nothing
        Dim xelBrandName As System.Xml.XmlNode = Nothing

        Dim strXmlFilePath As String
        Dim strTempEpoFolder As String
        Dim strTempFolderName As String
        Dim strTempDOCXFolderName As String
        Dim strTempSingleDOCXFilePath As String
        Dim strSingleExportedPDFFilePath As String
        Dim strSubject As String = ""
        Dim ouiItem As Object
        Dim lCount As Integer
        Dim ouiAttachments As Object = Nothing
        Dim lIndex As Integer
        Dim strPDFFilePath As String

        Dim strNewFolderName As String
        Dim blnCreateTOFile As Boolean
        Dim blnPdfFiles As Boolean
        Dim strTempAttFolder As String
        Dim blnFilesDeleted As Boolean = False

        Dim blnPDFWriting As Boolean = False

        ' Math.Abs turns CInt's -1 into 1, so the fourth command-line field is 1 only for
        ' CombineIntoDocx and StickyPDF and 0 otherwise. The second field is CInt(False), which is
        ' 0, and the fifth is a literal 1.
        If intPDFType = enPDFExportMode.CombineIntoDocx Or intPDFType = enPDFExportMode.StickyPDF Then
            blnPDFWriting = True
        End If

        strPDFFilePath = OpenFileFromDisk("Portable Document (*.pdf)|*.pdf")

        If strPDFFilePath <> "" Then
            If Not IsFileInUse(strPDFFilePath) Then
                strPDFFilePath = GetFilePathWithoutExtension(strPDFFilePath, wdFormatPDF)
            Else
                Call subSendMessage("The chosen PDF file '" & strPDFFilePath & "' is already in used by another process. Close the program using it and try again.")

                Exit Sub
            End If
        End If

        If strPDFFilePath <> "" Then
            xmlDoc = New System.Xml.XmlDocument
            xelRoot = xmlDoc.CreateElement("DocumentProcess")

            If TypeOf ouiItems Is Outlook.Selection Or TypeOf ouiItems Is Outlook.Items Then
                ouiAttachments = ouiItems

                If ouiAttachments IsNot Nothing Then
                    lCount = ouiAttachments.Count
                    strTempFolderName = "Documents_" & GenerateRandomString(7)

                    If lCount > 10000 Then
                        Dim iAns As MsgBoxResult
                        iAns = MsgBox(LANG_LIMIT_REACHED, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Email to PDF for Outlook")

                        If iAns = MsgBoxResult.Yes Then
                            lCount = 10000
                        End If
                    End If

                    strTempEpoFolder = fncClearEndSlash(GetWindowsTempEpoFolder())
                    strTempDOCXFolderName = ""

                    For lIndex = 1 To lCount
                        blnFilesDeleted = False
                        strTempDOCXFolderName = ""

                        Application.DoEvents()

                        If blnStopProcessing Then Exit For

                        ouiItem = ouiAttachments.Item(lIndex)

                        strTempDOCXFolderName = strTempFolderName & CStr(lIndex)
                        strTempSingleDOCXFilePath = fncClearEndSlash(strTempEpoFolder) & "\" & GetValidWindowsFileName(strTempDOCXFolderName)
                        strTempSingleDOCXFilePath = fncClearEndSlash(strTempSingleDOCXFilePath)

                        strTempAttFolder = ""

                        ' MsgNative writes a .msg copy and leaves DestinationFile empty. Any other
                        ' mode except SeparateAttMsgEml converts to PDF through
                        ' SaveDocumentFromSpecfiedPath.
                        If intPDFType = enPDFExportMode.MsgNative Then
                            strSingleExportedPDFFilePath = SaveAsMsgfile(ouiItem, strTempSingleDOCXFilePath)
                            strTempSingleDOCXFilePath = ""

                        ElseIf intPDFType = enPDFExportMode.SeparateAttMsgEml Then
                            strSingleExportedPDFFilePath = ""
                            strTempSingleDOCXFilePath = ""

                            strNewFolderName = GenerateRandomString(6)
                            blnCreateTOFile = True
                            blnPdfFiles = False
                            strTempAttFolder = subSaveAttachmentsToFolder(ouiItem, strTempEpoFolder, strNewFolderName, blnCreateTOFile, blnPdfFiles, False, False, "", False, False, intPDFType, blnFilesDeleted)

                            If blnFilesDeleted Then
                                subDeleteTempFilesFolder(strTempAttFolder)
                            End If
                        Else
                            strSingleExportedPDFFilePath = mExportToWordDocuments.SaveDocumentFromSpecfiedPath(ouiItem, strTempSingleDOCXFilePath, wdFormatPDF, False, False, False, False, False, strTempAttFolder, intPDFType, False, Nothing)
                        End If

                        strSubject = "Email " & CStr(lIndex) & " : " & GetFileName50characters(ouiItem.Subject)

                        xelBrand = xelRoot.AppendChild(xmlDoc.CreateElement("ConvertFile"))
                        xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("Format"))
                        xelBrandName.InnerText = wdFormatPDF
                        xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("SourceFile"))
                        xelBrandName.InnerText = strSingleExportedPDFFilePath
                        xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("DestinationFile"))
                        xelBrandName.InnerText = fncClearEndSlash(strTempSingleDOCXFilePath)

                        xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("AttachmentTempFolder"))
                        xelBrandName.InnerText = strTempAttFolder

                        xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("Subject"))
                        xelBrandName.InnerText = strSubject

                        ReleaseCOM(ouiItem, True)
                        ouiItem = Nothing
                    Next
                End If

                ReleaseCOM(ouiAttachments, True)
                ouiAttachments = Nothing

            Else
                strTempEpoFolder = fncClearEndSlash(GetWindowsTempEpoFolder())
                strTempFolderName = "Documents_" & GenerateRandomString(7)

                ouiItem = ouiItems

                strTempSingleDOCXFilePath = fncClearEndSlash(strTempEpoFolder) & "\" & GetValidWindowsFileName(strTempFolderName)
                strTempSingleDOCXFilePath = fncClearEndSlash(strTempSingleDOCXFilePath)

                strTempAttFolder = ""

                strSubject = "Email : " & GetFileName50characters(ouiItem.Subject)

                If intPDFType = enPDFExportMode.MsgNative Then
                    strSingleExportedPDFFilePath = SaveAsMsgfile(ouiItem, strTempSingleDOCXFilePath)
                    strTempSingleDOCXFilePath = ""

                ElseIf intPDFType = enPDFExportMode.SeparateAttMsgEml Then
                    strSingleExportedPDFFilePath = ""
                    strTempSingleDOCXFilePath = ""

                    strNewFolderName = GenerateRandomString(6)
                    blnCreateTOFile = True
                    blnPdfFiles = False
                    strTempAttFolder = subSaveAttachmentsToFolder(ouiItem, strTempEpoFolder, strNewFolderName, blnCreateTOFile, blnPdfFiles, False, False, "", False, False, intPDFType, blnFilesDeleted)

                    ' For a single item, removed attachment files end the method, so no job is
                    ' written and nothing is launched.
                    If blnFilesDeleted Then
                        subDeleteTempFilesFolder(strTempAttFolder)

                        Exit Sub
                    End If
                Else
                    strSingleExportedPDFFilePath = mExportToWordDocuments.SaveDocumentFromSpecfiedPath(ouiItem, strTempSingleDOCXFilePath, wdFormatPDF, False, False, False, False, False, strTempAttFolder, intPDFType, False, Nothing)
                End If

                xelBrand = xelRoot.AppendChild(xmlDoc.CreateElement("ConvertFile"))
                xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("Format"))
                xelBrandName.InnerText = wdFormatPDF
                xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("SourceFile"))
                xelBrandName.InnerText = strSingleExportedPDFFilePath
                xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("DestinationFile"))
                xelBrandName.InnerText = fncClearEndSlash(strTempSingleDOCXFilePath)

                xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("AttachmentTempFolder"))
                xelBrandName.InnerText = strTempAttFolder

                xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("Subject"))
                xelBrandName.InnerText = strSubject

                ReleaseCOM(ouiItem, True)
                ouiItem = Nothing
            End If

            xelBrand = xelRoot.AppendChild(xmlDoc.CreateElement("PDFFilePath"))
            xelBrand.InnerText = strPDFFilePath

            xmlDoc.AppendChild(xelRoot)

            strXmlFilePath = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"

            On Error Resume Next
            xmlDoc.Save(strXmlFilePath)
            Err.Clear()

            If My.Computer.FileSystem.FileExists(strXmlFilePath) Then
                ' Fields: job path, 0 (not forwarded), mode, the blnPDFWriting value as 1 or 0,
                ' literal 1, 0, 0, then an empty field.
                subExecute("PeldeNor.EmailToPDFProcess", EncodeFriendlyCommandParameter(strXmlFilePath) & "|" & CInt(False) & "|" & CInt(intPDFType) & "|" & Math.Abs(CInt(blnPDFWriting)) & "|1|0|0||", "")
            End If

            xmlDoc = Nothing
            xelRoot = Nothing
            xelBrandName = Nothing
            xelBrand = Nothing
        End If

        Exit Sub
L1:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.AppendToExistingPdfFile")
    End Sub

    ''' <summary>
    ''' Exports a folder's items. An empty folder gives a popup. One item is exported directly,
    ''' unless it is a StorageItem, which is skipped without a message. Two or more open
    ''' fBatchExport bound to the folder, with forwarding off and PDF as the format.
    ''' </summary>
    Public Sub SaveFolderItemsAsPdf(oufFolder As Outlook.MAPIFolder, Optional ePDFType As enPDFExportMode = enPDFExportMode.Undefined, Optional blnAdvancedMode As Boolean = False)
        Dim ouiItem As Object = Nothing

        On Error GoTo L0

        Dim ouiItems As Object = Nothing

        If Not oufFolder Is Nothing Then
            ouiItems = oufFolder.Items

            If ouiItems.Count = 0 Then
                PopupMessage("There are no items to process in this folder!", "Email to PDF for Outlook")
            ElseIf ouiItems.Count = 1 Then
                ouiItem = ouiItems.Item(1)

                If Not ouiItem Is Nothing Then
                    If Not TypeOf ouiItem Is Outlook.StorageItem Then
                        Call mExportToWordDocuments.SaveOutlookItemToWordDocuments(ouiItem, wdFormatPDF, False, ePDFType, blnAdvancedMode)
                    End If
                End If
            Else
                Dim frmMultipleSelection As New fBatchExport

                frmMultipleSelection.oufFolder = oufFolder
                frmMultipleSelection.blnForward = False
                frmMultipleSelection.intPDFType = ePDFType
                frmMultipleSelection.intDocumentFormat = wdFormatPDF

                frmMultipleSelection.subSetUI()
                frmMultipleSelection.ShowDialog()

                frmMultipleSelection = Nothing
            End If
        End If

        Err.Clear()


        ReleaseCOM(ouiItem, True)
        ouiItem = Nothing

        ReleaseCOM(ouiItems, True)
        ouiItems = Nothing

        Err.Clear()

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.SaveFolderItemsAsPdf")
    End Sub

    ''' <summary>
    ''' Exports the explorer selection in the given format. One item is exported directly, with
    ''' StorageItems skipped. Several open fBatchExport with forwarding off. Resume Next replaces
    ''' the L1 handler at once, so failures here do not reach the global handler; no explorer, no
    ''' selection and an empty selection all jump to the shared cleanup at L0.
    ''' </summary>
    Public Sub ExportSelectedItemsSingleMode(intFileFormat As Integer, Optional ePDFType As enPDFExportMode = enPDFExportMode.Undefined, Optional blnAdvancedMode As Boolean = False)
        If Not IsValidCall() Then Exit Sub

        Dim ouiItem As Object = Nothing
        Dim ouiExplorer As Outlook.Explorer = Nothing
        Dim ouiSelection As Outlook.Selection = Nothing

        On Error GoTo L1
        On Error Resume Next
        ouiExplorer = oua.ActiveExplorer

        If Not ouiExplorer Is Nothing Then
            On Error Resume Next
            ouiSelection = ouiExplorer.Selection
        End If

        If ouiSelection Is Nothing Then GoTo L0

        If ouiSelection.Count = 0 Then GoTo L0

        If ouiSelection.Count = 1 Then
            ouiItem = ouiSelection.Item(1)

            If ouiItem Is Nothing Then GoTo L0

            If Not TypeOf ouiItem Is Outlook.StorageItem Then
                Call mExportToWordDocuments.SaveOutlookItemToWordDocuments(ouiItem, intFileFormat, False, ePDFType, blnAdvancedMode)
            End If
        Else
            Dim frmMultipleSelection As New fBatchExport

            frmMultipleSelection.blnForward = False
            frmMultipleSelection.intPDFType = ePDFType
            frmMultipleSelection.intDocumentFormat = intFileFormat

            frmMultipleSelection.subSetUI()
            frmMultipleSelection.ShowDialog()

            frmMultipleSelection = Nothing
        End If
L0:
        Err.Clear()

        ReleaseCOM(ouiItem, True)
        ouiItem = Nothing

        ReleaseCOM(ouiSelection, True)
        ouiSelection = Nothing

        If intOutlookVersion > 14 Then
            ReleaseCOM(ouiExplorer, True)
        End If
        ouiExplorer = Nothing

        Err.Clear()

        Exit Sub
L1:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.ExportSelectedItemsSingleMode")
    End Sub

    ''' <summary>
    ''' Builds a text report of the selected mail's conversation into tb. It lists the row count,
    ''' then each table row's Subject and LastModificationTime, then every mail item reached from
    ''' the root items with its folder name, walking children through EnumerateConversation. The
    ''' report is filled only for a MailItem whose store has conversations enabled; otherwise tb
    ''' receives an empty string.
    ''' </summary>
    Private Sub TestEmailForwarding(selectedItem As Object, ByRef tb As TextBox)
        On Error GoTo L0

        Dim strContent As String = ""

        If TypeOf (selectedItem) Is Microsoft.Office.Interop.Outlook.MailItem Then
            Dim mailSelected As Microsoft.Office.Interop.Outlook.MailItem = TryCast(selectedItem, Microsoft.Office.Interop.Outlook.MailItem)
            If (TryCast(mailSelected.Parent, Microsoft.Office.Interop.Outlook.Folder)).Store.IsConversationEnabled = True Then
                Dim cv As Microsoft.Office.Interop.Outlook.Conversation = mailSelected.GetConversation
                If cv IsNot Nothing Then
                    ' Get the conversation Table object.
                    Dim tbl As Microsoft.Office.Interop.Outlook.Table
                    tbl = cv.GetTable()

                    strContent = "Conversation Items Count: " & tbl.GetRowCount().ToString()

                    strContent = strContent & (vbCrLf & "Conversation Items from Table:")
                    Dim r As Microsoft.Office.Interop.Outlook.Row
                    While Not tbl.EndOfTable
                        r = tbl.GetNextRow()
                        strContent = strContent & vbCrLf & r.Item("Subject") & " Modified: " + r.Item("LastModificationTime")
                    End While

                    strContent = strContent & (vbCrLf & "Conversation Items from Root:")

                    For Each node As Object In cv.GetRootItems()
                        If TypeOf node Is Outlook.MailItem Then
                            Dim ml As Outlook.MailItem = TryCast(node, Outlook.MailItem)
                            Dim parfol As Outlook.Folder = TryCast(ml.Parent, Outlook.Folder)

                            Dim str As String = ml.Subject & " in folder " & parfol.Name
                            strContent = strContent & vbCrLf & str
                        End If

                        EnumerateConversation(node, cv, strContent)
                    Next
                End If
            End If
        End If

        tb.Text = strContent

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.TestEmailForwarding")
    End Sub

    ''' <summary>
    ''' Depth-first walk of a conversation. Each child that is a MailItem adds a line "subject in
    ''' folder name"; children of any type are still descended into. strContent is ByRef, so lines
    ''' accumulate in the caller's string in visit order.
    ''' </summary>
    Private Sub EnumerateConversation(item As Object, conversation As Outlook.Conversation, ByRef strContent As String)
        On Error GoTo L0

        Dim childItems As Outlook.SimpleItems = conversation.GetChildren(item)

        If childItems.Count > 0 Then
            For Each childItem As Object In childItems
                If TypeOf childItem Is Outlook.MailItem Then
                    Dim ml As Outlook.MailItem = TryCast(childItem, Outlook.MailItem)
                    Dim parfol As Outlook.Folder = TryCast(ml.Parent, Outlook.Folder)

                    Dim str As String = ml.Subject & " in folder " & parfol.Name
                    strContent = strContent & vbCrLf & str
                End If

                EnumerateConversation(childItem, conversation, strContent)
            Next
        End If

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.EnumerateConversation")
    End Sub

    ''' <summary>
    ''' Merges the explorer selection into one PDF chosen through a save dialog, with mode
    ''' Undefined, no forwarding and the given advanced flag.
    ''' </summary>
    Public Sub ExportSelectedItemsMergeMode(Optional blnAdvancedMode As Boolean = False)
        On Error GoTo L0

        If Not IsValidCall() Then Exit Sub

        Dim ouiExplorer As Outlook.Explorer = Nothing
        Dim ouiSelection As Outlook.Selection = Nothing

        ouiExplorer = oua.ActiveExplorer
        ouiSelection = ouiExplorer.Selection

        Call MergeItemsInOnePDF(ouiSelection, enPDFExportMode.Undefined, False, , , blnAdvancedMode)

        ReleaseCOM(ouiSelection, True)
        ouiSelection = Nothing

        If intOutlookVersion > 14 Then
            ReleaseCOM(ouiExplorer, True)
        End If
        ouiExplorer = Nothing

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.ExportSelectedItemsMergeMode")
    End Sub

    ''' <summary>
    ''' Merges a whole folder into one PDF, suggesting the folder name as the file name. Only
    ''' MergedAttachments asks the combine options; any other result than OK from that dialog ends
    ''' without work. For other modes the dialog is skipped and the child mode stays Undefined. An
    ''' empty folder gives a popup instead of a merge.
    ''' </summary>
    Public Sub ConvertFolderToOnePdf(oufFolder As Outlook.MAPIFolder, intPdfType As enPDFExportMode, Optional blnAdvancedMode As Boolean = False)
        On Error GoTo L0

        Dim frmCombine As New fCombineAll
        Dim DialogRes As DialogResult = DialogResult.OK
        Dim intPDFTypeChild As enPDFExportMode = enPDFExportMode.Undefined

        ' Option mapping: optCombine gives CombineIntoDocx, optEmbed gives MergedAttachments, and
        ' anything else gives MsgNative.
        If intPdfType = enPDFExportMode.MergedAttachments Then
            DialogRes = frmCombine.ShowDialog()

            If DialogRes = DialogResult.OK Then
                If frmCombine.optCombine.Checked Then
                    intPDFTypeChild = enPDFExportMode.CombineIntoDocx
                ElseIf frmCombine.optEmbed.Checked Then
                    intPDFTypeChild = enPDFExportMode.MergedAttachments
                Else
                    intPDFTypeChild = enPDFExportMode.MsgNative
                End If
            End If
        End If

        If DialogRes = DialogResult.OK Then
            Dim strFolderName As String = ""
            Dim ouiItems As Outlook.Items = Nothing

            ouiItems = oufFolder.Items
            strFolderName = oufFolder.Name

            If ouiItems.Count = 0 Then
                PopupMessage("There are no items to process in this folder!", "Email to PDF for Outlook")
            Else
                Call MergeItemsInOnePDF(ouiItems, intPdfType, False, , , blnAdvancedMode, strFolderName, intPDFTypeChild)
            End If

            ReleaseCOM(ouiItems, True)
            ouiItems = Nothing
        End If

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.ConvertFolderToOnePdf")
    End Sub

    ''' <summary>
    ''' Always asks the combine options first, then merges the explorer selection with
    ''' MergedAttachments as the outer mode and the chosen option as the child mode. The same
    ''' mapping applies: optCombine gives CombineIntoDocx, optEmbed gives MergedAttachments, and
    ''' anything else gives MsgNative. blnForward is passed through, so a forwarded run names the
    ''' file in an InputBox instead of a save dialog.
    ''' </summary>
    Public Sub CombineEmailsToPdfPortfolio(Optional blnForward As Boolean = False)
        On Error GoTo L0

        If Not IsValidCall() Then Exit Sub

        Dim frmCombine As New fCombineAll
        Dim intPDFType As enPDFExportMode

        Dim DialogRes As DialogResult = frmCombine.ShowDialog()

        If DialogRes = DialogResult.OK Then
            Dim ouiExplorer As Outlook.Explorer = Nothing
            Dim ouiSelection As Outlook.Selection = Nothing

            If frmCombine.optCombine.Checked Then
                intPDFType = enPDFExportMode.CombineIntoDocx
            ElseIf frmCombine.optEmbed.Checked Then
                intPDFType = enPDFExportMode.MergedAttachments
            Else
                intPDFType = enPDFExportMode.MsgNative
            End If

            ouiExplorer = oua.ActiveExplorer
            ouiSelection = ouiExplorer.Selection

            Call MergeItemsInOnePDF(ouiSelection, enPDFExportMode.MergedAttachments, blnForward, , , , , intPDFType)

            ReleaseCOM(ouiSelection, True)
            ouiSelection = Nothing

            If intOutlookVersion > 14 Then
                ReleaseCOM(ouiExplorer, True)
            End If
            ouiExplorer = Nothing
        End If

        frmCombine = Nothing

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.CombineEmailsToPdfPortfolio")
    End Sub

    ''' <summary>
    ''' Removes closing html and body tags so more content can follow the body. Matching is binary
    ''' and covers only the all-upper and all-lower spellings: "&lt;/BODY&gt;" and "&lt;/body&gt;"
    ''' are removed, while "&lt;/Body&gt;" stays.
    ''' </summary>
    Public Function cleanBottomEnd(ByVal strRawHTMLBody As String) As String
        On Error Resume Next

        Dim strCleanBody As String

        strCleanBody = Replace(strRawHTMLBody, "</HTML>", "", 1, -1, CompareMethod.Binary)
        strCleanBody = Replace(strCleanBody, "</html>", "", 1, -1, CompareMethod.Binary)
        strCleanBody = Replace(strCleanBody, "</body>", "", 1, -1, CompareMethod.Binary)
        strCleanBody = Replace(strCleanBody, "</BODY>", "", 1, -1, CompareMethod.Binary)

        cleanBottomEnd = strCleanBody
    End Function

    ''' <summary>
    ''' Strips bare opening and closing html and body tags in all-upper or all-lower case only, with
    ''' binary comparison. A tag with attributes such as "&lt;body class=x&gt;" is not matched and
    ''' stays in the text.
    ''' </summary>
    Public Function CleanHTMLBody(ByVal strRawHTMLBody As String) As String
        On Error Resume Next

        Dim strCleanBody As String

        strCleanBody = Replace(strRawHTMLBody, "<HTML>", "", 1, -1, CompareMethod.Binary)
        strCleanBody = Replace(strCleanBody, "</HTML>", "", 1, -1, CompareMethod.Binary)
        strCleanBody = Replace(strCleanBody, "<html>", "", 1, -1, CompareMethod.Binary)
        strCleanBody = Replace(strCleanBody, "</html>", "", 1, -1, CompareMethod.Binary)
        strCleanBody = Replace(strCleanBody, "</body>", "", 1, -1, CompareMethod.Binary)
        strCleanBody = Replace(strCleanBody, "</BODY>", "", 1, -1, CompareMethod.Binary)
        strCleanBody = Replace(strCleanBody, "<body>", "", 1, -1, CompareMethod.Binary)
        strCleanBody = Replace(strCleanBody, "<BODY>", "", 1, -1, CompareMethod.Binary)

        CleanHTMLBody = strCleanBody
    End Function

    ''' <summary>
    ''' Forwards the explorer selection as a converted attachment. One item is converted into the
    ''' temp folder under GetAttachmentForwardName, with the two forward-related Boolean flags set.
    ''' Several open fBatchExport in forward mode. An empty selection does nothing. Resume Next
    ''' covers the whole method, so failures are not reported.
    ''' </summary>
    Public Sub AttachAndForwardSelectedItemsSingleMode(intFileFormat As Integer, Optional intPDFType As enPDFExportMode = enPDFExportMode.Undefined, Optional blnAdvanced As Boolean = False)
        If Not IsValidCall() Then Exit Sub

        Dim ouiItem As Object = Nothing
        Dim strAttFilePath As String
        Dim ouiExplorer As Outlook.Explorer = Nothing
        Dim ouiSelection As Outlook.Selection = Nothing

        On Error GoTo L0

        On Error Resume Next
        ouiExplorer = oua.ActiveExplorer
        ouiSelection = ouiExplorer.Selection

        If ouiSelection.Count = 0 Then

        ElseIf ouiSelection.Count = 1 Then
            ouiItem = ouiSelection.Item(1)

            If Not ouiItem Is Nothing Then
                strAttFilePath = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GetAttachmentForwardName(ouiItem)

                Call mExportToWordDocuments.SaveDocumentFromSpecfiedPath(ouiItem, strAttFilePath, intFileFormat, True, True, False, False, False, "", intPDFType, blnAdvanced, Nothing)
            End If
        Else
            Dim frmMultipleSelection As New fBatchExport

            frmMultipleSelection.intPDFType = intPDFType
            frmMultipleSelection.blnForward = True
            frmMultipleSelection.intDocumentFormat = intFileFormat

            frmMultipleSelection.subSetUI()
            frmMultipleSelection.ShowDialog()

            frmMultipleSelection = Nothing
        End If

        ReleaseCOM(ouiItem, True)
        ouiItem = Nothing

        ReleaseCOM(ouiSelection, True)
        ouiSelection = Nothing

        If intOutlookVersion > 14 Then
            ReleaseCOM(ouiExplorer, True)
        End If
        ouiExplorer = Nothing

        Err.Clear()

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "modMain.AttachAndForwardSelectedItemsSingleMode")
    End Sub

    ''' <summary>
    ''' Merges the selection into one PDF with mode Undefined and forwarding on, so the file is
    ''' named in an InputBox and built in the temp folder.
    ''' </summary>
    Public Sub AttachAndForwardSelectedItemsMergeMode(Optional blnAdvanced As Boolean = False)
        On Error GoTo L0

        If Not IsValidCall() Then Exit Sub

        Dim ouiExplorer As Outlook.Explorer = Nothing
        Dim ouiSelection As Outlook.Selection = Nothing

        ouiExplorer = oua.ActiveExplorer
        ouiSelection = ouiExplorer.Selection

        Call MergeItemsInOnePDF(ouiSelection, enPDFExportMode.Undefined, True, , , blnAdvanced)

        ReleaseCOM(ouiSelection, True)
        ouiSelection = Nothing

        If intOutlookVersion > 14 Then
            ReleaseCOM(ouiExplorer, True)
        End If
        ouiExplorer = Nothing

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.AttachAndForwardSelectedItemsMergeMode")
    End Sub

    ''' <summary>
    ''' Opens the help PDF in the application folder through the shell. Does nothing when the file
    ''' is absent.
    ''' </summary>
    Public Sub OpenHelpPDFFile()
        On Error GoTo L0

        Dim strHelpPath As String

        strHelpPath = fncClearEndSlash(GetAppFolderPath()) & "\EmailToPDF.pdf"

        If My.Computer.FileSystem.FileExists(strHelpPath) Then
            Call ExecuteShell(strHelpPath)
        End If

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Toolbar.cmdHelpTopics.Click")
    End Sub

    ''' <summary>
    ''' Opens the automation dialog, but only after both the license check and the
    ''' professional-feature check pass.
    ''' </summary>
    Public Sub AutomationDocuments()
        On Error GoTo L0

        If Not IsValidCall() Then Exit Sub
        If Not IsProfessionalFunctionalityAllowed(False) Then Exit Sub

        Dim frmAuto As New fAuto

        frmAuto.ShowDialog()

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Toolbar.AutomationDocuments")
    End Sub

    ''' <summary>
    ''' Settings are shown by the external process. The argument is "Settings|" followed by CInt of
    ''' IsEnterpriseSetup and a trailing separator.
    ''' </summary>
    Public Sub ShowSettings()
        On Error GoTo L0

        If Not IsValidCall() Then Exit Sub

        Call subExecute("PeldeNor.EmailToPDFProcess", "Settings|" & CInt(IsEnterpriseSetup) & "|", "")

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.ShowSettings")
    End Sub

    ''' <summary>
    ''' Shows the license form modally; any error goes to the global handler.
    ''' </summary>
    Public Sub ShowRegister()
        On Error GoTo L0

        Dim frmLicense As New fLicense

        frmLicense.ShowDialog()

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Toolbar.ShowRegister")
    End Sub

    ''' <summary>
    ''' Shows the about form modally; any error goes to the global handler.
    ''' </summary>
    Public Sub ShowAbout()
        On Error GoTo L0

        Dim frmAbout As New fAbout

        frmAbout.ShowDialog()

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Toolbar.ShowAbout")
    End Sub

    ''' <summary>
    ''' Auto-processing for one item under a given monitored-folder setting. The destination is the
    ''' folder's destination directory plus the name from GetAutoDefaultNameForDocument, without
    ''' extension. The item is saved as PDF in the folder's configured mode. Only a non-empty result
    ''' from SaveDocumentFromSpecfiedPath marks or deletes the item through SetAutoProcessFlag; on
    ''' failure the item is left untouched.
    ''' </summary>
    Public Function ProcessItemToDocument(ByRef ouiItem As Object, objMonitoredFolder As cMonitoredFolder) As Object
        '//
        '// IF HERE, THEN THE ITEM IS DEFINITELY A MsgItem
        '//
        Dim strFileFolderPathNoExt As String
        Dim strReturn As String = ""

        On Error GoTo L0
        'get the file path and make sure the extension is removed at the end
        strFileFolderPathNoExt = fncClearEndSlash(objMonitoredFolder.strDestinationFolder) & "\" & GetAutoDefaultNameForDocument(ouiItem, objMonitoredFolder)

        Dim strUserFilePath As String = GetFileNamePathAfterOverwritePolicy(strFileFolderPathNoExt & GetExtensionFromFormatIndex(wdFormatPDF), objMonitoredFolder)

        strReturn = SaveDocumentFromSpecfiedPath(ouiItem, strFileFolderPathNoExt, wdFormatPDF, True, False, False, True, False, "", objMonitoredFolder.intPDFType, False, objMonitoredFolder)


        If strReturn <> "" Then Call SetAutoProcessFlag(ouiItem)

        ProcessItemToDocument = strReturn

        Exit Function
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mMain.ProcessItemToDocument2")
    End Function

    ''' <summary>
    ''' Same processing, but the settings are looked up by folder path in dicList. A failed lookup
    ''' is swallowed and leaves objMonitoredFolder Nothing, so the item is not processed and the
    ''' function returns an empty string.
    ''' </summary>
    Public Function ProcessItemToDocument(ouiItem As Object, strFolderPath As String) As Object
        Dim objMonitoredFolder As cMonitoredFolder
        Dim strFileFolderPathNoExt As String
        Dim strReturn As String = ""

        On Error Resume Next
        objMonitoredFolder = objGlobalSettings.objMonitoredFolders.dicList(strFolderPath)

        Err.Clear()
        On Error GoTo L1

        If objMonitoredFolder IsNot Nothing Then
            'get the file path and make sure the extension is removed at the end
            strFileFolderPathNoExt = fncClearEndSlash(objMonitoredFolder.strDestinationFolder) & "\" & GetAutoDefaultNameForDocument(ouiItem, objMonitoredFolder)

            Dim strUserFilePath As String = strFileFolderPathNoExt & GetExtensionFromFormatIndex(wdFormatPDF)
            strUserFilePath = GetFileNamePathAfterOverwritePolicy(strUserFilePath, objMonitoredFolder)


            strReturn = SaveDocumentFromSpecfiedPath(ouiItem, strFileFolderPathNoExt, wdFormatPDF, True, False, False, True, False, "", objMonitoredFolder.intPDFType, False, objMonitoredFolder)


            If strReturn <> "" Then Call SetAutoProcessFlag(ouiItem)
        End If

        ProcessItemToDocument = strReturn

        Exit Function
L1:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mMain.ProcessItemToDocument")
    End Function

    ''' <summary>
    ''' Marks an auto-processed item. When intDeleteAutoProcessedItems is non-zero, the item is
    ''' deleted whatever its type. Otherwise only a MailItem is changed: BillingInformation gets
    ''' EPO_PROCESSED, the flag is set complete and the item is saved. Other item types stay
    ''' unmarked. Every failure is ignored, and a missing item or missing settings returns at once.
    ''' </summary>
    Public Sub SetAutoProcessFlag(ByRef ouiItem As Object)
        On Error Resume Next

        If ouiItem Is Nothing Then
            Exit Sub
        End If

        If objGlobalSettings Is Nothing Then
            Exit Sub
        End If

        If objGlobalSettings.intDeleteAutoProcessedItems <> 0 Then

            On Error Resume Next
            ouiItem.Delete()

            Err.Clear()
        Else

            If TypeOf (ouiItem) Is Outlook.MailItem Then

                On Error Resume Next

                ouiItem.BillingInformation = EPO_PROCESSED

                ouiItem.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                ouiItem.Save()
                Err.Clear()
            End If

        End If

        Err.Clear()
    End Sub

    ''' <summary>
    ''' Exports a single item in the given format. From an explorer only the first selected item is
    ''' used, even when several are selected; otherwise the inspector's current item is used.
    ''' StorageItems are skipped.
    ''' </summary>
    Public Sub subSaveToFile(intFormat As Integer, Optional intPDFType As enPDFExportMode = enPDFExportMode.Undefined, Optional blnAdvancedMode As Boolean = False)
        On Error GoTo L0

        If Not IsValidCall() Then Exit Sub

        Dim ouiItem As Object = Nothing
        Dim ouiExplorer As Outlook.Explorer = Nothing
        Dim ouiSelection As Outlook.Selection = Nothing
        Dim ouiWindowInspector As Outlook.Inspector = Nothing

        If IsExplorerWindow() Then
            ouiExplorer = oua.ActiveExplorer
            ouiSelection = ouiExplorer.Selection

            On Error Resume Next

            If ouiSelection.Count > 0 Then
                ouiItem = ouiSelection.Item(1)
                Err.Clear()
            End If
        Else
            On Error Resume Next
            ouiWindowInspector = oua.ActiveInspector

            If ouiWindowInspector.CurrentItem IsNot Nothing Then
                ouiItem = ouiWindowInspector.CurrentItem
                Err.Clear()
            End If
        End If

        If ouiItem IsNot Nothing Then
            If Not TypeOf ouiItem Is Outlook.StorageItem Then
                Call mExportToWordDocuments.SaveOutlookItemToWordDocuments(ouiItem, intFormat, False, intPDFType, blnAdvancedMode)
            End If
        End If

        ReleaseCOM(ouiItem, True)
        ouiItem = Nothing

        If intOutlookVersion > 14 Then
            ReleaseCOM(ouiWindowInspector, True)
        End If
        ouiWindowInspector = Nothing

        ReleaseCOM(ouiSelection, True)
        ouiSelection = Nothing

        If intOutlookVersion > 14 Then
            ReleaseCOM(ouiExplorer, True)
        End If
        ouiExplorer = Nothing

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Export.subSaveToFile")
    End Sub

    ''' <summary>
    ''' Forwards a single item as a converted attachment through ForwardSingleItem. It takes the
    ''' first selected item in an explorer or the inspector's current item, and does nothing when
    ''' there is none.
    ''' </summary>
    Public Sub subAttachAndForward(intFormat As Integer, Optional ePDFType As enPDFExportMode = enPDFExportMode.Undefined, Optional blnAdvanced As Boolean = False)
        On Error GoTo L0

        If Not IsValidCall() Then Exit Sub

        Dim ouiItem As Object = Nothing
        Dim ouiExplorer As Outlook.Explorer = Nothing
        Dim ouiSelection As Outlook.Selection = Nothing
        Dim ouiWindowInspector As Outlook.Inspector = Nothing

        If IsExplorerWindow() Then
            On Error Resume Next
            ouiExplorer = oua.ActiveExplorer
            ouiSelection = ouiExplorer.Selection

            If ouiSelection.Count > 0 Then
                ouiItem = ouiSelection.Item(1)
                Err.Clear()
            End If
        Else
            On Error Resume Next
            ouiWindowInspector = oua.ActiveInspector

            If ouiWindowInspector.CurrentItem IsNot Nothing Then
                ouiItem = ouiWindowInspector.CurrentItem
                Err.Clear()
            End If
        End If

        If ouiItem IsNot Nothing Then
            Call ForwardSingleItem(ouiItem, intFormat, ePDFType, blnAdvanced)
        End If

        ReleaseCOM(ouiItem, True)
        ouiItem = Nothing

        If intOutlookVersion > 14 Then
            ReleaseCOM(ouiWindowInspector, True)
        End If
        ouiWindowInspector = Nothing

        ReleaseCOM(ouiSelection, True)
        ouiSelection = Nothing

        If intOutlookVersion > 14 Then
            ReleaseCOM(ouiExplorer, True)
        End If
        ouiExplorer = Nothing

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Export.subAttachAndForward")
    End Sub

    ''' <summary>
    ''' Converts the item into the temp folder under GetAttachmentForwardName, with both
    ''' forward-related Boolean flags set. Nothing happens for a Nothing item.
    ''' </summary>
    Public Sub ForwardSingleItem(ByVal ouiItem As Object, intFileFormat As Integer, Optional ePDFType As enPDFExportMode = enPDFExportMode.Undefined, Optional blnAdvanced As Boolean = False)
        On Error GoTo L0

        Dim strAttFilePath As String
        Dim strTempAttFolder As String = ""

        If Not ouiItem Is Nothing Then
            strAttFilePath = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GetAttachmentForwardName(ouiItem)
            Call mExportToWordDocuments.SaveDocumentFromSpecfiedPath(ouiItem, strAttFilePath, intFileFormat, True, True, False, False, False, strTempAttFolder, ePDFType, blnAdvanced, Nothing)
        End If

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Addin.ForwardSingleItem")
    End Sub

    ''' <summary>
    ''' Ends every running instance of the external conversion process by name.
    ''' </summary>
    Public Sub subKillAllTITProcesses()
        On Error GoTo L0

        KillAllProcesses("PeldeNor.EmailToPDFProcess")

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Addin.subKillAllTITProcesses")
    End Sub

    ''' <summary>
    ''' Reports whether the external conversion process is running. Returns False after reporting an
    ''' error.
    ''' </summary>
    Public Function IsEPOProcessRunningStill() As Boolean
        On Error GoTo L0

        Return IsProcessAppRunning("PeldeNor.EmailToPDFProcess")
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Addin.IsEPOProcessRunningStill")
    End Function

    ''' <summary>
    ''' Opens the support-subscription page in the shell. The email and key are added, escaped with
    ''' Uri.EscapeDataString, only when the user is registered and both values are non-empty.
    ''' Otherwise the page opens with just the application parameter.
    ''' </summary>
    Public Sub subCheckSupportSubscription()
        On Error GoTo L0

        Dim strUrl As String = "https://www.vendor.example/help/AppSupportSubscription.php?App=EPO"

        'do not show method implies user is not registered or validly licensed.
        If blnRegistered Then
            If strRegisteredEmail <> "" And strLicensedKey <> "" Then
                Dim strApp As String = "EPO"

                strUrl = "https://www.vendor.example/help/AppSupportSubscription.php?App=" & strApp & "&Email=" & Uri.EscapeDataString(strRegisteredEmail) & "&Key=" & Uri.EscapeDataString(strLicensedKey)
            End If
        End If

        ExecuteShell(strUrl)

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "License.ShowSupportSubscription")
    End Sub

    ''' <summary>
    ''' Same page, but built from the given email and key. Both must be non-empty for them to be
    ''' added.
    ''' </summary>
    Public Sub subCheckSupportSubscription(ByVal strEmail As String, ByVal strKey As String)
        On Error GoTo L0

        Dim strUrl As String = "https://www.vendor.example/help/AppSupportSubscription.php?App=EPO"

        If strEmail <> "" And strKey <> "" Then
            Dim strApp As String = "EPO"
            strUrl = "https://www.vendor.example/help/AppSupportSubscription.php?App=" & strApp & "&Email=" & Uri.EscapeDataString(strEmail) & "&Key=" & Uri.EscapeDataString(strKey)
        End If

        ExecuteShell(strUrl)

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "License.ShowSupportSubscription2")
    End Sub

    ''' <summary>
    ''' Runs ResetMailPdfEmbedAction on one item: the open inspector's current item, or else the
    ''' first selected item in the explorer. Several selected items still reset only the first. The
    ''' inspector and explorer references go through ReleaseCOM only when intOutlookVersion is above
    ''' 14.
    ''' </summary>
    Public Sub ResetMail()
        If Not IsValidCall() Then Exit Sub

        Dim ouiItem As Object = Nothing
        Dim ouiExplorer As Outlook.Explorer = Nothing
        Dim ouiSelection As Outlook.Selection = Nothing

        Dim i As Integer

        On Error GoTo L0

        If IsActiveWindowOfInspector() Then
            Dim ouiDocAsIn As Outlook.Inspector = Nothing

            On Error Resume Next
            ouiDocAsIn = oua.ActiveInspector
            If Not ouiDocAsIn Is Nothing Then
                On Error Resume Next
                ouiItem = ouiDocAsIn.CurrentItem
            End If

            If Not ouiItem Is Nothing Then
                Call mExportToWordDocuments.ResetMailPdfEmbedAction(ouiItem, True)
            End If

            ReleaseCOM(ouiItem, True)
            ouiItem = Nothing

            If intOutlookVersion > 14 Then
                ReleaseCOM(ouiDocAsIn, True)
            End If
            ouiDocAsIn = Nothing
        Else
            On Error Resume Next
            ouiExplorer = oua.ActiveExplorer
            If ouiExplorer IsNot Nothing Then
                ouiSelection = ouiExplorer.Selection
            End If

            If ouiSelection IsNot Nothing Then
                Err.Clear()
                i = ouiSelection.Count

                If i > 0 Then
                    On Error Resume Next
                    ouiItem = ouiSelection.Item(1)
                    If ouiItem IsNot Nothing Then
                        Call mExportToWordDocuments.ResetMailPdfEmbedAction(ouiItem, True)
                    End If
                End If
            End If

            Err.Clear()
            ReleaseCOM(ouiItem, True)
            ouiItem = Nothing

            ReleaseCOM(ouiSelection, True)
            ouiSelection = Nothing

            If intOutlookVersion > 14 Then
                ReleaseCOM(ouiExplorer, True)
            End If
            ouiExplorer = Nothing
        End If

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.ResetMail")
    End Sub

    ''' <summary>
    ''' Attaches a PDF back to a mail through SaveToStickyPDF. The item comes from the open
    ''' inspector, or from strInlineEntryID resolved in strStoreID, or from the explorer selection.
    ''' A selection of one is processed directly; a larger selection opens fBatchStickyPDF, and an
    ''' empty one ends the method.
    ''' </summary>
    Public Sub AttachPDFBackToEmail(Optional ePDFStickyType As enPDFExportMode = enPDFExportMode.Undefined, Optional strInlineEntryID As String = "", Optional strStoreID As String = "")
        If Not IsValidCall() Then Exit Sub

        Dim ouiItem As Object = Nothing
        Dim ouiExplorer As Outlook.Explorer = Nothing
        Dim ouiSelection As Outlook.Selection = Nothing

        Dim intCount As Integer

        On Error GoTo L0

        If IsActiveWindowOfInspector() Then
            Dim ouiDocAsIn As Outlook.Inspector = Nothing

            On Error Resume Next
            ouiDocAsIn = oua.ActiveInspector
            If Not ouiDocAsIn Is Nothing Then
                On Error Resume Next
                ouiItem = ouiDocAsIn.CurrentItem
            End If

            If Not ouiItem Is Nothing Then
                Call mExportToWordDocuments.SaveToStickyPDF(ouiItem, True, "", False, ePDFStickyType, "")
            End If

            ReleaseCOM(ouiItem, True)
            ouiItem = Nothing

            If intOutlookVersion > 14 Then
                ReleaseCOM(ouiDocAsIn, True)
            End If
            ouiDocAsIn = Nothing
        Else
            If strInlineEntryID <> "" Then
                On Error Resume Next
                ouiItem = ounCurrNameSpace.GetItemFromID(strInlineEntryID, strStoreID)

                If Not ouiItem Is Nothing Then
                    Call mExportToWordDocuments.SaveToStickyPDF(ouiItem, True, "", False, ePDFStickyType, strStoreID)
                End If

                ReleaseCOM(ouiItem, True)
                ouiItem = Nothing
            Else
                On Error Resume Next
                ouiExplorer = oua.ActiveExplorer

                If ouiExplorer IsNot Nothing Then
                    ouiSelection = ouiExplorer.Selection
                End If

                If ouiSelection IsNot Nothing Then
                    Err.Clear()
                    intCount = ouiSelection.Count

                    Select Case intCount
                        Case 0
                            Exit Sub

                        Case 1
                            On Error Resume Next
                            ouiItem = ouiSelection.Item(1)
                            If ouiItem Is Nothing Then Exit Sub

                            Call mExportToWordDocuments.SaveToStickyPDF(ouiItem, True, "", False, ePDFStickyType, "")
                        Case Else
                            Dim frmBatchStickyPDF As New fBatchStickyPDF

                            frmBatchStickyPDF.ePDFStickyType = ePDFStickyType

                            ' "[X]" in the batch text is replaced by the selection count, so five
                            ' selected mails show "5" there.
                            frmBatchStickyPDF.lblSelected.Text = Replace(LANG_BATCH_INFO_STICKY, "[X]", CStr(intCount))
                            frmBatchStickyPDF.ShowDialog()
                    End Select
                End If

                Err.Clear()

                ouiItem = Nothing

                ReleaseCOM(ouiSelection, True)
                ouiSelection = Nothing

                If intOutlookVersion > 14 Then
                    ReleaseCOM(ouiExplorer, True)
                End If
                ouiExplorer = Nothing
            End If
        End If

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.AttachPDFBackToEmail")
    End Sub

    ''' <summary>
    ''' Builds a sticky-PDF batch job for every item in ouiItems. Each item is exported with
    ''' SaveToStickyPDF in SimpleCopyOutlookReceived mode, whatever ePDFStickyType is. Each entry
    ''' stores the item's EntryID and the given StoreID, so the external process can find the mail
    ''' again. ePDFStickyType only travels on the command line. pb tracks progress and is hidden at
    ''' the end; blnStopProcessing stops the loop, but the partial job is still launched.
    ''' </summary>
    Public Sub ProcessItemsStickyPDF(ouiItems As Object, StoreID As String, ByRef pb As ProgressBar, Optional ePDFStickyType As enPDFExportMode = enPDFExportMode.Undefined)
        Dim lCount As Integer
        Dim i As Integer
        Dim ouiItem As Object = Nothing
        Dim xmlDoc As System.Xml.XmlDocument
        Dim xelRoot As System.Xml.XmlElement
        Dim xelBrand As System.Xml.XmlNode
        Dim xelBrandName As System.Xml.XmlNode
        Dim strXmlFilePath As String
        Dim strPDFFilePath As String
        Dim strEntryID As String
        Dim blnCanProcess As Boolean
        Dim strTempFolderPath As String
        Dim strSubject As String = ""

        On Error GoTo L0

        If Not ouiItems Is Nothing Then
            xmlDoc = New System.Xml.XmlDocument
            xelRoot = xmlDoc.CreateElement("DocumentProcess")

            lCount = ouiItems.Count
            pb.Maximum = lCount
            On Error Resume Next
            pb.Visible = True
            Err.Clear()

            For i = 1 To lCount
                On Error Resume Next
                pb.Value = i

                Err.Clear()

                blnCanProcess = True

                If blnStopProcessing Then Exit For

                Application.DoEvents()

                On Error Resume Next
                ' A failed item fetch leaves ouiItem Nothing and the index is skipped with no
                ' entry, instead of reaching the handler.
                ouiItem = ouiItems.Item(i)

                Err.Clear()
                On Error GoTo L0

                If Not ouiItem Is Nothing Then
                    If blnCanProcess Then
                        strEntryID = ouiItem.EntryID

                        strTempFolderPath = ""
                        strPDFFilePath = mExportToWordDocuments.SaveToStickyPDF(ouiItem, False, strTempFolderPath, False, enPDFExportMode.SimpleCopyOutlookReceived, "")

                        xelBrand = xelRoot.AppendChild(xmlDoc.CreateElement("ConvertFile"))

                        xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("Format"))
                        xelBrandName.InnerText = wdFormatPDF

                        xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("SourceFile"))
                        xelBrandName.InnerText = strPDFFilePath

                        xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("EntryID"))
                        xelBrandName.InnerText = strEntryID

                        xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("StoreID"))
                        xelBrandName.InnerText = StoreID

                        xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("AttachmentTempFolder"))
                        xelBrandName.InnerText = strTempFolderPath

                        strSubject = GetFileName50characters(ouiItem.Subject)

                        xelBrandName = xelBrand.AppendChild(xmlDoc.CreateElement("Subject"))
                        xelBrandName.InnerText = strSubject


                    End If
                End If

                ReleaseCOM(ouiItem, True)
                ouiItem = Nothing
            Next

            xmlDoc.AppendChild(xelRoot)

            strXmlFilePath = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"
            On Error Resume Next
            xmlDoc.Save(strXmlFilePath)
            Err.Clear()

            If My.Computer.FileSystem.FileExists(strXmlFilePath) Then
                ' Arguments: encoded job path, the literal "StickyPDF", the sticky mode as an
                ' integer, then a trailing separator.
                Call subExecute("PeldeNor.EmailToPDFProcess", EncodeFriendlyCommandParameter(strXmlFilePath) & "|StickyPDF|" & CInt(ePDFStickyType) & "|", "")
            End If
        End If

        xmlDoc = Nothing
        xelRoot = Nothing
        xelBrandName = Nothing
        xelBrand = Nothing

        On Error Resume Next

        pb.Visible = False
        Err.Clear()

        ouiItem = Nothing

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.cmdProcess_Click")
    End Sub

    ''' <summary>
    ''' Gate for most commands. The license is checked again only when the user is neither
    ''' registered nor in evaluation, and the result of subGetLicense decides the call. Returns
    ''' False after reporting an error.
    ''' </summary>
    Public Function IsValidCall() As Boolean
        On Error GoTo L0

        Dim blnCheck As Boolean = True

        If Not blnRegistered And Not blnEval Then
            blnCheck = subGetLicense()
        Else
            blnCheck = True
        End If

        Return blnCheck
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.IsValidCall")
    End Function
End Module
