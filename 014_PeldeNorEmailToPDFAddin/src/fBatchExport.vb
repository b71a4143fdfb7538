' Runs a batch export of Outlook items to documents and hands the conversion job to an external
' process. Load localizes the form, works out the item type from the source folder and restores
' the last-used folder and naming choices. cmdProcess_Click validates input, loads the naming
' components for that item type and saves each item through SaveDocumentFromSpecfiedPath. It
' records every saved item in an XML job file in the temp folder, then starts
' PeldeNor.EmailToPDFProcess with that file's path. The public fields oufFolder, blnForward,
' intDocumentFormat and intPDFType are read but never set here, so they must already hold their
' values when Load and Proceed run.
Imports PeldeNor.EmailToPDFHelper
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Runtime.InteropServices
Imports System.Drawing.Icon
Imports PeldeNor.EmailToPDFHelper.mFileHandling
Imports System.Xml
Imports Microsoft.Win32
Public Class fBatchExport
    ''' <summary>
    ''' Path returned by SaveDocumentFromSpecfiedPath for the current item, written to the job as
    ''' SourceFile.
    ''' </summary>
    Dim strSavedFilePath As String
    ''' <summary>
    ''' Output folder plus the sanitized item name, without any extension.
    ''' </summary>
    Dim DestinationPath As String
    Dim strFilePath As String
    ''' <summary>
    ''' Target format, used to pick the extension for the existing-file check and written into each
    ''' job entry's Format node.
    ''' </summary>
    Public intDocumentFormat As mWordAutomation.typExportToFile
    Public intPDFType As mGlobal.enPDFExportMode
    ''' <summary>
    ''' Set by cmdCancel_Click during a run and checked at the top of each loop pass, so a stop
    ''' takes effect before the next item.
    ''' </summary>
    Dim blnStopProcessing As Boolean
    Dim blnGenericName As Boolean
    ''' <summary>
    ''' When True, output goes to the temp folder, the destination folder is not validated, the
    ''' existing-file check is skipped and the flag is passed on the process command line.
    ''' </summary>
    Public blnForward As Boolean
    ''' <summary>
    ''' Derived at load from the folder's DefaultItemType, with post folders mapped to mail; it
    ''' selects which naming settings cmdProcess_Click loads.
    ''' </summary>
    Dim intItemType As Outlook.OlItemType
    ''' <summary>
    ''' When set, every item in this folder is exported; when Nothing, the active explorer's current
    ''' selection is used instead.
    ''' </summary>
    Public oufFolder As Outlook.MAPIFolder = Nothing
    ''' <summary>
    ''' Up to five naming components and four separators, loaded per item type when metadata naming
    ''' is chosen and passed together to GetBatchDefaultNameForDocument.
    ''' </summary>
    Dim strOutputFileName1 As String = ""
    Dim strOutputFileName2 As String = ""
    Dim strOutputFileName3 As String = ""
    Dim strOutputFileName4 As String = ""
    Dim strOutputFileName5 As String = ""
    Dim strSep As String = ""
    Dim strSep2 As String = ""
    Dim strSep3 As String = ""
    Dim strSep4 As String = ""

    Private Sub fBatchExport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
10:
        Dim objFolder As Outlook.MAPIFolder = Nothing
20:
        Dim objExplorer As Outlook.Explorer = Nothing
30:
        Me.Text = LANG_BATCH_EXPORT
40:
        lblSpecifyFolder.Text = LANG_SPECIFY_FOLDER_TO_SAVE_DOCS
60:
        lblNamingScheme.Text = LANG_NAMING_SCHEME
70:
        optNamingGeneric.Text = LANG_GENERIC_NAME
80:
        optNamingMetadata.Text = LANG_USE_OUTLOOK_METADATA
140:
        cmdProcess.Text = LANG_PROCEED
150:
        cmdCancel.Text = LANG_EXIT
160:
        If Not oufFolder Is Nothing Then
170:
            objFolder = oufFolder
180:
        Else
190:
            ' Errors are suppressed so that a missing explorer leaves objFolder as Nothing;
            ' intItemType then keeps its default value, olMailItem (0).
            On Error Resume Next
200:
            objExplorer = oua.ActiveExplorer
210:
            objFolder = objExplorer.CurrentFolder
220:
            Err.Clear()
230:
        End If
240:
        On Error GoTo L1
250:
        If Not objFolder Is Nothing Then
280:
            ' Other folder types, such as contacts, leave intItemType unchanged.
            Select Case objFolder.DefaultItemType
                Case Outlook.OlItemType.olMailItem, Outlook.OlItemType.olPostItem
320:
                    intItemType = Outlook.OlItemType.olMailItem
330:
                Case Outlook.OlItemType.olAppointmentItem
370:
                    intItemType = Outlook.OlItemType.olAppointmentItem
380:
                Case Outlook.OlItemType.olTaskItem
420:
                    intItemType = Outlook.OlItemType.olTaskItem
430:
            End Select
        End If
440:
        With objGlobalSettings
450:
            txtDestinationFolder.Text = .strBatchFolderPath
470:
            txtGenericName.Text = .strGenericName
680:
            If .intBatchNamingOption = 0 Then
690:
                optNamingGeneric.Checked = True
700:
                ' The handlers are called directly because setting Checked to a value it already
                ' holds raises no CheckedChanged, and the generic-name box's enabled state must
                ' still match the restored option.
                optNamingGeneric_CheckedChanged(Nothing, Nothing)
710:
            Else
720:
                optNamingMetadata.Checked = True
730:
                optNamingMetadata_CheckedChanged(Nothing, Nothing)
740:
            End If
750:
        End With
        ' Only the folder obtained from the explorer is released; oufFolder is reused later by
        ' cmdProcess_Click to read its Items.
        If oufFolder Is Nothing Then
            ReleaseCOM(objFolder, True)
        End If
760:
        objFolder = Nothing
770:
        ' The explorer is released only when intOutlookVersion is above 14.
        If intOutlookVersion > 14 Then
            ReleaseCOM(objExplorer, True)
        End If
780:
        objExplorer = Nothing
790:
        Exit Sub
L1:
800:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, _
                              "fBatchExport.Form_Load")

    End Sub

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
10:
        On Error GoTo L0
20:
30:
        FBD.Description = LANG_CHOOSE_FOLDER_TO_STORE
40:
        FBD.ShowNewFolderButton = True
50:
        Dim dres As DialogResult = FBD.ShowDialog()
60:
        ' Cancelling the dialog leaves the existing folder text unchanged.
        If dres = Windows.Forms.DialogResult.OK Then
70:
            txtDestinationFolder.Text = FBD.SelectedPath
80:

        End If
90:
        Exit Sub

L0:
100:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, _
                              "cmdBrowse_Click")

    End Sub


    Private Sub subEnableControls(ByVal blnEnable As Boolean)

        ' Disabled first, so the name box stays disabled unless controls are being enabled and
        ' generic naming is selected. cmdProcess is not touched; its visibility is swapped in
        ' cmdProcess_Click instead.
        txtGenericName.Enabled = False
        cmdBrowse.Enabled = blnEnable
        cmdCancel.Enabled = blnEnable
        optNamingGeneric.Enabled = blnEnable
        optNamingMetadata.Enabled = blnEnable
        If blnEnable = True Then
            If optNamingGeneric.Checked = True Then
                txtGenericName.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Validates input, saves the choices to settings, exports each item and writes one XML entry
    ''' per exported item. It then starts the external process with the job file and closes the
    ''' form.
    ''' </summary>
    Private Sub cmdProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProcess.Click
10:
20:
30:
        Dim lngItems As Integer, i As Integer
        Dim objItems As Object = Nothing
40:
50:
        Dim strFileName As String
        Dim objOutlookItem As Object = Nothing
60:
70:
        Dim oXMLDoc As Object
        Dim oXMLRoot As Xml.XmlElement = Nothing
80:
        Dim oXMLNode As XmlNode = Nothing
90:
        Dim oXMLNodeChild As XmlNode = Nothing
100:
110:
120:
        Dim strFolderPath As String, strXMLFilePath As String
        Dim colFiles As Collection = Nothing
130:
        Dim strActualFileName As String = ""
140:
        On Error GoTo L4
150:
        lblWarning.Visible = False
160:
        ' In forward mode the files go to the temp folder, so the destination box is not checked.
        If blnForward = False Then
170:
            If txtDestinationFolder.Text = "" Then
180:
                lblWarning.Text = LANG_CHOOSE_VALID_FOLDER
190:
                lblWarning.Visible = True
200:
                Exit Sub
210:
            End If
220:
            ' The trailing slash is removed before the existence check.
            If My.Computer.FileSystem.DirectoryExists(mFileHandling.fncClearEndSlash(txtDestinationFolder.Text)) = False Then
230:
                lblWarning.Text = LANG_CHOOSE_VALID_FOLDER
240:
                lblWarning.Visible = True
250:
                Exit Sub
260:
            End If
270:
            strFolderPath = txtDestinationFolder.Text
280:
        Else
290:
            strFolderPath = fncClearEndSlash(GetWindowsTempEpoFolder())
300:
        End If
310:
        blnGenericName = False
320:
        If optNamingGeneric.Checked = True Then
330:
            If txtGenericName.Text = "" Then
340:
                lblWarning.Text = LANG_INPUT_GENERIC_NAME_INFO
350:
                lblWarning.Visible = True
360:
                Exit Sub
370:
            End If
380:
            blnGenericName = True
390:
        Else
400:
            ' Only metadata naming loads these fields; in generic mode any previously loaded
            ' values remain but are not used.
            Select Case intItemType
                Case Outlook.OlItemType.olMailItem, Outlook.OlItemType.olPostItem
410:
                    strOutputFileName1 = objGlobalSettings.strDefaultNameMail1
420:
                    strOutputFileName2 = objGlobalSettings.strDefaultNameMail2
430:
                    strOutputFileName3 = objGlobalSettings.strDefaultNameMail3
440:
                    strOutputFileName4 = objGlobalSettings.strDefaultNameMail4
450:
                    strOutputFileName5 = objGlobalSettings.strDefaultNameMail5
460:
                    strSep = objGlobalSettings.strDefaultNameSeparatorMail
470:
                    strSep2 = objGlobalSettings.strDefaultNameSeparatorMail2
480:
                    strSep3 = objGlobalSettings.strDefaultNameSeparatorMail3
490:
                    strSep4 = objGlobalSettings.strDefaultNameSeparatorMail4
500:
                Case Outlook.OlItemType.olTaskItem
510:
                    strOutputFileName1 = objGlobalSettings.strDefaultNameTask1
520:
                    strOutputFileName2 = objGlobalSettings.strDefaultNameTask2
530:
                    strOutputFileName3 = objGlobalSettings.strDefaultNameTask3
540:
                    strOutputFileName4 = objGlobalSettings.strDefaultNameTask4
550:
                    strOutputFileName5 = objGlobalSettings.strDefaultNameTask5
560:
                    strSep = objGlobalSettings.strDefaultNameSeparatorTask
570:
                    strSep2 = objGlobalSettings.strDefaultNameSeparatorTask2
580:
                    strSep3 = objGlobalSettings.strDefaultNameSeparatorTask3
590:
                    strSep4 = objGlobalSettings.strDefaultNameSeparatorTask4
600:
                Case Outlook.OlItemType.olAppointmentItem
610:
                    strOutputFileName1 = objGlobalSettings.strDefaultNameAppointment1
620:
                    strOutputFileName2 = objGlobalSettings.strDefaultNameAppointment2
630:
                    strOutputFileName3 = objGlobalSettings.strDefaultNameAppointment3
640:
                    strOutputFileName4 = objGlobalSettings.strDefaultNameAppointment4
650:
                    strOutputFileName5 = objGlobalSettings.strDefaultNameAppointment5
660:
                    strSep = objGlobalSettings.strDefaultNameSeparatorAppointment
670:
                    strSep2 = objGlobalSettings.strDefaultNameSeparatorAppointment2
680:
                    strSep3 = objGlobalSettings.strDefaultNameSeparatorAppointment3
690:
                    strSep4 = objGlobalSettings.strDefaultNameSeparatorAppointment4
700:
            End Select
710:
            ' With all five components blank there is nothing to build a name from, so the run is
            ' refused.
            If strOutputFileName1 = "" And strOutputFileName2 = "" And strOutputFileName3 = "" And _
            strOutputFileName4 = "" And strOutputFileName5 = "" Then
720:
                lblWarning.Text = LANG_CHOOSE_ATLEAST_ONE_NAMING_SCHEME
730:
                lblWarning.Visible = True
740:
                Exit Sub
750:
            End If
760:
        End If
770:
        ' Proceed is swapped for Cancel, and cmdCancel_Click then treats a click as a stop request
        ' instead of a close.
        blnStopProcessing = False
        cmdProcess.Visible = False
780:
        cmdCancel.Visible = True
790:
        Dim strError As String, strPDFPath As String
800:
810:
        Dim blnNoError As Boolean
820:
830:
        Dim objExplorer As Outlook.Explorer = Nothing
840:
        subEnableControls(False)
        ' subEnableControls(False) disables Cancel too, so it is re-enabled to let the user stop
        ' the loop.
        cmdCancel.Enabled = True
850:
        If Not oufFolder Is Nothing Then
860:
            objItems = oufFolder.Items
870:
        Else
880:
            ' If the selection cannot be read, objItems stays Nothing, the whole export block is
            ' skipped and the form just closes.
            On Error Resume Next
890:
            objExplorer = oua.ActiveExplorer
900:
            objItems = objExplorer.Selection
910:
            Err.Clear()
920:
        End If
930:
        Me.Cursor = Cursors.WaitCursor
940:
        On Error GoTo L4
950:
        If Not objItems Is Nothing Then
960:
            With objGlobalSettings
980:
                ' Settings are written before any item is processed, so they persist even if the
                ' run is stopped or fails.
                .strBatchFolderPath = txtDestinationFolder.Text
990:
                If optNamingGeneric.Checked = True Then
1000:
                    .intBatchNamingOption = 0
1010:
                    .strGenericName = txtGenericName.Text
1020:
                Else
1030:
                    .intBatchNamingOption = 1
1040:
                End If
1050:
                .WriteSettings()
1060:
            End With
1070:
            ' oXMLDoc is declared As Object, so createElement, appendChild and save are late-bound
            ' calls on the XmlDocument.
            oXMLDoc = New Xml.XmlDocument
1080:
            With oXMLDoc
1090:
                ' The root is created now but attached to the document only after the loop.
                oXMLRoot = .createElement("DocumentProcess")
1100:
            End With
1110:
            lngItems = objItems.Count
1120:
            pb.Maximum = lngItems
1130:
            On Error Resume Next
1140:
            pb.Visible = True
            lblWarning.Text = "Please wait... working..."
            lblWarning.Visible = True
1150:
            Err.Clear()
1160:
            colFiles = New Collection
1170:
            ' Outlook collections are 1-based. Application.DoEvents lets a Cancel click run
            ' between items, and the stop flag is checked at the top of each pass.
            For i = 1 To lngItems
1180:
                blnNoError = True
1190:
                If blnStopProcessing = True Then
                    Exit For
                End If
1200:
                Application.DoEvents()
1210:
                On Error Resume Next
1220:
                ' objOutlookItem is reset to Nothing after every item it holds, so a failed fetch
                ' leaves it Nothing and that index is skipped.
                objOutlookItem = objItems.Item(i)
1230:
                Err.Clear()
1240:
                On Error GoTo L4
1250:
                If Not objOutlookItem Is Nothing Then
1260:
                    ' StorageItem objects in the collection are skipped.
                    If Not TypeOf (objOutlookItem) Is Outlook.StorageItem Then
1270:
                        If blnGenericName = False Then
1280:
                            strFileName = mDeriveNameFromOutlookItem.GetBatchDefaultNameForDocument(objOutlookItem, strOutputFileName1, strOutputFileName2, _
                            strOutputFileName3, strOutputFileName4, strOutputFileName5, _
                            strSep, strSep2, strSep3, strSep4)
1290:
                            If strFileName <> "" Then
1300:
1310:
1320:
1340:
                                ' Names already exported in this run get a numbered suffix; for
                                ' example, a second "Report" becomes "Report 001".
                                strFileName = GetValidFileNamePathFromCollection(colFiles, strFileName)
1350:
1360:
1370:
1330:
1380:
                            End If
1390:
                            ' The metadata-derived name is recorded as the entry's
                            ' AttachmentPrefix.
                            strActualFileName = strFileName
1400:
                        Else
1410:
                            ' The generic name plus the 1-based index, for example "Invoice" and
                            ' item 3 give "Invoice3". The index keeps these names unique, so no
                            ' suffixing is needed.
                            strFileName = txtGenericName.Text & CStr(i)
1420:
                        End If
1430:
                        ' Metadata naming can produce an empty name, which falls back to "Unnamed"
                        ' plus the index.
                        If strFileName = "" Then
                            strFileName = "Unnamed" & CStr(i)
                        End If
1440:
                        On Error Resume Next
1450:
                        pb.Value = i
1460:
                        Err.Clear()
1470:
                        On Error GoTo L4
1480:
                        ' The name is passed through GetValidWindowsFileName, but strFilePath
                        ' carries no extension; the extension comes from the format.
                        DestinationPath = fncClearEndSlash(strFolderPath) & "\" & GetValidWindowsFileName(strFileName)
1490:
                        strFilePath = fncClearEndSlash(DestinationPath)
1500:
                        If blnForward = False Then
1510:
                            ' Outside forward mode, an existing file with the target extension
                            ' causes the item to be skipped, with no save and no job entry.
                            strPDFPath = strFilePath & GetExtensionFromFormatIndex(intDocumentFormat)
1520:
                            If My.Computer.FileSystem.FileExists(strPDFPath) = True Then
1530:
                                blnNoError = False
1540:
                            End If
1550:
                        End If
1560:
                        If blnNoError = True Then
1570:
                            strError = ""
1580:
                            ' strError is cleared before the call, and its value afterwards is
                            ' stored in the AttachmentTempFolder node.
                            strSavedFilePath = SaveDocumentFromSpecfiedPath(objOutlookItem, strFilePath, intDocumentFormat, False, False, False, False, False, strError, intPDFType, False, Nothing)
1590:
                            ' Each saved item gets one ConvertFile entry holding Format,
                            ' SourceFile, DestinationFile, AttachmentTempFolder and
                            ' AttachmentPrefix.
                            oXMLNode = oXMLRoot.AppendChild(oXMLDoc.createElement("ConvertFile"))
1600:
                            oXMLNodeChild = oXMLNode.AppendChild(oXMLDoc.createElement("Format"))
1610:
                            oXMLNodeChild.InnerText = CStr(Me.intDocumentFormat)
1620:
                            oXMLNodeChild = oXMLNode.AppendChild(oXMLDoc.createElement("SourceFile"))
1630:
                            oXMLNodeChild.InnerText = strSavedFilePath
1640:
                            oXMLNodeChild = oXMLNode.AppendChild(oXMLDoc.createElement("DestinationFile"))
1650:
                            oXMLNodeChild.InnerText = strFilePath
1660:
                            oXMLNodeChild = oXMLNode.AppendChild(oXMLDoc.createElement("AttachmentTempFolder"))
1670:
                            oXMLNodeChild.InnerText = strError
1680:
                            oXMLNodeChild = oXMLNode.AppendChild(oXMLDoc.createElement("AttachmentPrefix"))
1690:
                            oXMLNodeChild.InnerText = strActualFileName
1700:
                            ' The name is both the item and the key, and Contains guards the Add
                            ' against the exception a duplicate key would raise.
                            If colFiles.Contains(strFileName) = False Then
1710:
                                colFiles.Add(strFileName, strFileName)
1720:
                            End If
1730:
                        End If
1740:
                    End If
1750:
                    ' Each item is released inside the loop so COM references do not pile up
                    ' across a large folder.
                    ReleaseCOM(objOutlookItem, True)
1760:
                    objOutlookItem = Nothing
1770:
                End If
1780:
            Next
1790:
            colFiles.Clear()
1800:
            colFiles = Nothing
1810:
            oXMLDoc.appendChild(oXMLRoot)
1820:
            ' The job file gets a random 7-character name in the same temp folder used for forward
            ' output.
            strXMLFilePath = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"
1830:
            On Error Resume Next
1840:
            oXMLDoc.save(strXMLFilePath)
1850:
            Err.Clear()
1860:
            ' Errors from the save are suppressed, so the process starts only if the file actually
            ' exists.
            If My.Computer.FileSystem.FileExists(strXMLFilePath) Then
1870:
                ' The fields are separated by "|": the encoded XML path, CInt(blnForward) (-1 for
                ' True, 0 for False), the PDF type, then the fixed values 0|0|1|0 and two empty
                ' fields.
                mFileHandling.subExecute("PeldeNor.EmailToPDFProcess", _
                mWordAutomation.EncodeFriendlyCommandParameter(strXMLFilePath) & "|" & _
                CStr(CInt(blnForward)) & "|" & CStr(intPDFType) & "|0|0|1|0||", "")
1880:
            End If
1890:
        End If
1900:
        oXMLDoc = Nothing
1910:
        oXMLRoot = Nothing
1920:
        oXMLNodeChild = Nothing
1930:
        oXMLNode = Nothing
1940:
        ' Cleanup runs after normal completion or a stop, and the form closes either way.
        Me.Cursor = Cursors.Default
1950:
        subEnableControls(True)
1960:
        On Error Resume Next
1970:
        pb.Visible = False
1980:
        Err.Clear()
1990:
        cmdProcess.Visible = True
2000:
        cmdCancel.Visible = False
2010:
        ReleaseCOM(objItems, True)
2020:
        objItems = Nothing
2030:
        ' The item is normally already Nothing here, because the loop releases each one.
        ReleaseCOM(objOutlookItem, True)
2040:
        objOutlookItem = Nothing
2050:
        ReleaseCOM(objExplorer, True)
2060:
        objExplorer = Nothing
2070:
        Me.Close()
2080:
        Exit Sub

L4:
2090:
        ' The error path reports the failure, restores the cursor and controls, and releases the
        ' COM objects, but leaves the form open.
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, _
                              "fBatchExport.cmdProcess_Click")
        Me.Cursor = Cursors.Default
        subEnableControls(True)
        pb.Visible = False
        cmdProcess.Visible = True
        ReleaseCOM(objItems, True)
        objItems = Nothing
        ReleaseCOM(objOutlookItem, True)
        objOutlookItem = Nothing
        ReleaseCOM(objExplorer, True)
        objExplorer = Nothing

    End Sub

    ''' <summary>
    ''' Finds the first name not yet in colFiles by appending a space and a three-digit counter to
    ''' the original name. The counter starts at 1 and rises until the name is free; an unused name
    ''' is returned unchanged.
    ''' </summary>
    Private Function GetValidFileNamePathFromCollection(ByVal colFiles As Collection, ByVal strFileName As String) As String
10:
        On Error GoTo L0
20:
        Dim strTemp As String = strFileName
50:
        Dim intFileNum As Integer = 0
80:
110:
        While colFiles.Contains(strTemp)
120:
            intFileNum += 1
130:
            Dim strFileNum As String = CStr(intFileNum)
140:
            ' Counters are padded to three digits: 1 gives " 001" and 42 gives " 042". From 100 up
            ' the digits are used as they are, and from 1000 up they are appended with no leading
            ' space.
            If Len(strFileNum) = 1 Then
150:
                strFileNum = " 00" & strFileNum
160:
            ElseIf Len(strFileNum) = 2 Then
170:
                strFileNum = " 0" & strFileNum
180:
            End If
190:
            ' The suffix is always added to the original base name, so suffixes do not stack (e.g.
            ' "Report 002", not "Report 001 001").
            strTemp = strFileName & strFileNum
200:
        End While
210:
        Return strTemp
L0:
230:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, _
                              "FileModule.GetValidFileNamePathFromCollection")

    End Function


    ''' <summary>
    ''' Shows the forward group box in place of the folder label; it only changes visibility, so it
    ''' must be called after blnForward is set.
    ''' </summary>
    Public Sub subSetUI()
        If blnForward = True Then
            gbForward.Visible = True
            lblSpecifyFolder.Visible = False
        Else
            gbForward.Visible = False
            lblSpecifyFolder.Visible = True
        End If

    End Sub

    Private Sub optNamingGeneric_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNamingGeneric.CheckedChanged
10:
        On Error Resume Next
30:
        txtGenericName.Enabled = True
    End Sub

    Private Sub optNamingMetadata_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNamingMetadata.CheckedChanged
        txtGenericName.Enabled = False
    End Sub

    ''' <summary>
    ''' During a run, when Proceed is hidden, this only sets the stop flag; the loop exits before
    ''' the next item and the normal cleanup closes the form. Otherwise it closes the form at once.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If cmdProcess.Visible = False Then
            blnStopProcessing = True
            Exit Sub
        End If
        Me.Close()
    End Sub
End Class
