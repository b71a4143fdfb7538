' Keeps the add-in's ribbon buttons in line with what is selected or open in Outlook, and tracks
' item events for open and selected items. On each explorer selection change, the handler counts
' the selection and picks one of three states: nothing selected, one item, or several items. The
' export and forward groups each have a hide routine and a show routine that set captions and
' visibility from that state. A shared dictionary, dicOutlookItemEvents, maps an item key to an
' OutlookItemEventsClass wrapper. The connect routines add wrappers under that key, and the
' inspector-close path must build the identical key to find and remove the wrapper.
Option Explicit On

Imports Microsoft.Office.Interop
Imports PeldeNor.EmailToPDFHelper


Partial Public Class DEOAddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "Code added to the addin by the wizard"

    'Designer

#End Region

    ''' <summary>
    ''' Reads the selection count under Resume Next, so a selection that cannot be read counts as 0.
    ''' That gives three states: 0 hides both combine groups; 1 turns multiple mode off and shows
    ''' buttons only if the item itself can be fetched; anything more turns multiple mode on. For
    ''' example, selecting three emails gives intItem = 3, sets blnMultipleItemsModeExplorer to True
    ''' and shows the combine-selected and Portfolio buttons while hiding the per-item Advanced
    ''' buttons.
    ''' </summary>
    Private Sub adxOutlookEvents_ExplorerSelectionChange(sender As Object, explorer As Object) Handles adxOutlookEvents.ExplorerSelectionChange
10:     On Error GoTo ErrorHandler

20:     On Error Resume Next

30:     Dim objExplorer As Outlook.MAPIFolder = explorer.CurrentFolder

60:     Dim objSelection As Object = Nothing
        ' Only the single-item branch uses this, to check that the lone selected item can actually
        ' be retrieved.
        Dim objItem As Object = Nothing
70:     On Error Resume Next
80:     Dim intItem As Integer = 0
        ' If Selection or Count raises here, the error is swallowed and intItem keeps its initial
        ' 0, so the empty-selection branch runs.
        objSelection = explorer.Selection
90:     intItem = objSelection.Count
100:    Err.Clear()

110:    On Error GoTo ErrorHandler

120:    If intItem = 0 Then
130:        Call ExportToFile_HideAll()
140:        Call ForwardAsAttachment_HideAll()

150:        blnMultipleItemsModeExplorer = False
160:    ElseIf intItem = 1 Then
170:        blnMultipleItemsModeExplorer = False 'disable multipleitem mode

180:        On Error Resume Next

190:        objItem = objSelection(1)
200:        Err.Clear()
210:        If Not objItem Is Nothing Then
220:            Call ExportToFile_ShowRelevantButtons(False)
230:            Call ForwardAsAttachment_ShowRelevantButtons(False)
240:        End If
250:        objItem = Nothing
260:    Else
270:        blnMultipleItemsModeExplorer = True
280:        Call ExportToFile_ShowRelevantButtons(blnMultipleItemsModeExplorer)
290:        Call ForwardAsAttachment_ShowRelevantButtons(blnMultipleItemsModeExplorer)
300:    End If
        ' Drops the selection reference once both button groups have been updated.
        objSelection = Nothing

    Exit_Function:
320:    Exit Sub
    ' From the GoTo onward, errors reach here; Erl gives the numeric label of the failing
    ' statement for the shared error handler.
    ErrorHandler:
330:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Toolbar.Explorer.SelectionChange")
    End Sub

    ''' <summary>
    ''' Hides only the combine-selected and Portfolio export buttons; the per-item export buttons
    ''' keep whatever visibility they last had.
    ''' </summary>
    Private Sub ExportToFile_HideAll()
        'hides all buttons for saving to PDF

10:     On Error Resume Next

20:     On Error GoTo ErrorHandler


50:     cmdCombineSelectedItemsIntoOnePDF_C.Visible = False
60:     cmdCombineSelectedItemsIntoOnePDF_CA.Visible = False

70:     cmdCombineSelectedItemsIntoOnePDF.Visible = False
80:     cmdCombineSelectedItemsIntoOnePDFA.Visible = False
90:     cmdCombineEmailsIntoPdfPortfolio.Visible = False
100:    cmdCombineEmailsIntoPdfPortfolio_C.Visible = False

    Exit_Function:
180:    Exit Sub
    ErrorHandler:
190:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Toolbar.Explorer.ExportToFile_HideAll")
    End Sub

    ''' <summary>
    ''' Forward-as-attachment counterpart of ExportToFile_HideAll: hides the combine-selected and
    ''' Portfolio forward buttons and leaves the per-item forward buttons unchanged.
    ''' </summary>
    Private Sub ForwardAsAttachment_HideAll()
10:     On Error Resume Next

20:     On Error GoTo ErrorHandler

        'hides all buttons for forward as attachments
50:     cmdForwardCombineSelectedItemsIntoOnePDF_C.Visible = False
60:     cmdForwardCombineSelectedItemsIntoOnePDF_CA.Visible = False

70:     cmdForwardCombineSelectedItemsIntoOnePDF.Visible = False
80:     cmdForwardCombineSelectedItemsIntoOnePDFA.Visible = False
90:     cmdForwardCombineSelectedItemsIntoPdfPortfolio.Visible = False
100:    cmdForwardCombineSelectedItemsIntoPdfPortfolio_C.Visible = False

130:    cmdForwardCombineSelectedItemsIntoPdfPortfolio_C.Visible = False

    Exit_Function:
180:    Exit Sub
    ErrorHandler:
190:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Toolbar.Explorer.ForwardAsAttachment_HideAll")
    End Sub

    ''' <summary>
    ''' Re-applies every caption from the language constants on each call, then sets visibility from
    ''' blnMultipleMode. Per-item Advanced buttons show only when it is False, and combine-selected
    ''' and Portfolio buttons only when it is True. With False, cmdCombineAttachmentsIntoOnePDFA is
    ''' visible and cmdCombineSelectedItemsIntoOnePDF is hidden. It also sets captions on two
    ''' forward _C/_CA buttons whose visibility is left to ForwardAsAttachment_ShowRelevantButtons.
    ''' The English-only branch overrides two _C captions after the shared ones are set.
    ''' </summary>
    Private Sub ExportToFile_ShowRelevantButtons(ByVal blnMultipleMode As Boolean)
10:     On Error GoTo ErrorHandler

20:     cmdSaveAsSeparatePDFs.Caption = LANG_OUTPUT_INDIVIDUAL_PDF 'sets the label
30:     cmdCombineAttachmentsIntoOnePDF.Caption = LANG_MERGE_ALL_ATTACHMENTS_TO_SINGLE_PDF 'sets the label
40:     cmdCombineAllIntoOnePDF.Caption = LANG_CONVERT_MERGED_ALL_PDF_EMBED 'sets the label
50:     cmdCombineAttachmentsIntoOnePDFA.Caption = LANG_MERGE_ALL_ATTACHMENTS_TO_SINGLE_PDF & " (Advanced...)"
60:     cmdCombineAllIntoOnePDFA.Caption = LANG_CONVERT_MERGED_ALL_PDF_EMBED & " (Advanced...)"
70:     cmdCombineAttachmentsIntoOnePDFA.Visible = Not blnMultipleMode
80:     cmdCombineAllIntoOnePDFA.Visible = Not blnMultipleMode

90:     cmdCombineSelectedItemsIntoOnePDF.Caption = LANG_MERGE_TO_SINGLE
100:    cmdCombineSelectedItemsIntoOnePDFA.Caption = LANG_MERGE_TO_SINGLE & " (Advanced...)"
110:    cmdForwardCombineSelectedItemsIntoOnePDF_C.Caption = LANG_MERGE_TO_SINGLE
120:    cmdForwardCombineSelectedItemsIntoOnePDF_CA.Caption = LANG_MERGE_TO_SINGLE & " (Advanced...)"
130:    cmdCombineSelectedItemsIntoOnePDF_C.Caption = LANG_MERGE_TO_SINGLE
140:    cmdCombineSelectedItemsIntoOnePDF_CA.Caption = LANG_MERGE_TO_SINGLE & " (Advanced...)"

150:    cmdCombineSelectedItemsIntoOnePDF.Visible = blnMultipleMode
160:    cmdCombineSelectedItemsIntoOnePDFA.Visible = blnMultipleMode
170:    cmdCombineEmailsIntoPdfPortfolio.Caption = "Combine selected items to one PDF (Portfolio)"
180:    cmdCombineEmailsIntoPdfPortfolio.Visible = blnMultipleMode
190:    cmdCombineEmailsIntoPdfPortfolio_C.Caption = "Combine selected items to one PDF (Portfolio)"
200:    cmdCombineEmailsIntoPdfPortfolio_C.Visible = blnMultipleMode

210:    cmdCombineAttachmentsIntoOnePDF_CA.Visible = Not blnMultipleMode
220:    cmdCombineAllIntoOnePDF_CA.Visible = Not blnMultipleMode

230:    cmdCombineSelectedItemsIntoOnePDF_C.Visible = blnMultipleMode
240:    cmdCombineSelectedItemsIntoOnePDF_CA.Visible = blnMultipleMode
250:    If mGenericLang.intLangIndex = enumLanguages.English Then
260:        cmdCombineAllIntoOnePDF_C.Caption = "Combine item and attachments to one PDF"
270:        cmdCombineAllIntoOnePDF_CA.Caption = "Combine item and attachments to one PDF (Advanced...)"
280:    End If

    Exit_Function:
290:    Exit Sub
    ErrorHandler:
300:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Toolbar.Explorer.ExportToFile_ShowRelevantButtons")
    End Sub

    ''' <summary>
    ''' Same visibility rule as the export version, applied to the forward buttons. With GoTo
    ''' ErrorHandler in force, any failing assignment jumps to the shared handler and leaves the
    ''' buttons after it untouched.
    ''' </summary>
    Private Sub ForwardAsAttachment_ShowRelevantButtons(ByVal blnMultipleMode As Boolean)
10:     On Error Resume Next

20:     On Error GoTo ErrorHandler

100:    cmdForwardAsSeparatePDFs.Caption = LANG_FORWARD_AS_SEPARATE_PDFS 'sets the label
110:    cmdForwardCombineAttachmentsIntoOnePDF.Caption = LANG_FORWARD_COMBINE_ATTACHMENTS_TO_ONE_PDF 'sets the label
120:    cmdForwardCombineAttachmentsIntoOnePDFA.Caption = LANG_FORWARD_COMBINE_ATTACHMENTS_TO_ONE_PDF & " (Advanced...)"
130:    cmdForwardCombineAllIntoOnePDF.Caption = LANG_CONVERT_MERGED_ALL_PDF_EMBED 'sets the label
140:    cmdForwardCombineAllIntoOnePDFA.Caption = LANG_CONVERT_MERGED_ALL_PDF_EMBED & " (Advanced...)"
150:    cmdForwardCombineAttachmentsIntoOnePDFA.Visible = Not blnMultipleMode
160:    cmdForwardCombineAllIntoOnePDFA.Visible = Not blnMultipleMode

210:    cmdForwardCombineAttachmentsIntoOnePDF_CA.Visible = Not blnMultipleMode
220:    cmdForwardCombineAllIntoOnePDF_CA.Visible = Not blnMultipleMode

230:    cmdForwardCombineSelectedItemsIntoOnePDF_C.Visible = blnMultipleMode
240:    cmdForwardCombineSelectedItemsIntoOnePDF_CA.Visible = blnMultipleMode

290:    cmdForwardCombineSelectedItemsIntoOnePDF.Caption = LANG_MERGE_TO_SINGLE
300:    cmdForwardCombineSelectedItemsIntoOnePDFA.Caption = LANG_MERGE_TO_SINGLE & " (Advanced...)"
350:    cmdForwardCombineSelectedItemsIntoOnePDF.Visible = blnMultipleMode
360:    cmdForwardCombineSelectedItemsIntoOnePDFA.Visible = blnMultipleMode

370:    cmdForwardCombineSelectedItemsIntoPdfPortfolio.Caption = "Combine selected items to one PDF (Portfolio)" 'sets the label
380:    cmdForwardCombineSelectedItemsIntoPdfPortfolio_C.Caption = "Combine selected items to one PDF (Portfolio)" 'sets the label
420:    cmdForwardCombineSelectedItemsIntoPdfPortfolio.Visible = blnMultipleMode
430:    cmdForwardCombineSelectedItemsIntoPdfPortfolio_C.Visible = blnMultipleMode
690:    Err.Clear()
700:    If mGenericLang.intLangIndex = enumLanguages.English Then
740:        cmdForwardCombineAllIntoOnePDF_C.Caption = "Combine item and attachments to one PDF"
850:    End If
    Exit_Function:
860:    Exit Sub
    ErrorHandler:
870:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Toolbar.Explorer.ForwardAsAttachment_ShowRelevantButtons")
    End Sub

    ''' <summary>
    ''' Hooks item events for the one selected mail, appointment or task and records the wrapper in
    ''' dicOutlookItemEvents, so each key is connected once. There is no Catch: exceptions go to the
    ''' caller, and the Finally block still releases the selection.
    ''' </summary>
    Private Sub ConnectToSelectedItem(ByVal explorer As Object)
        ' A Nothing dictionary means event tracking is not set up, so nothing is connected.
        If dicOutlookItemEvents Is Nothing Then Exit Sub

        Dim objSelection As Outlook.Selection = Nothing
        Dim strEntryID As String = ""
        Try
            Dim myExplorer As Outlook._Explorer
            myExplorer = TryCast(explorer, Outlook._Explorer)

            ' TryCast gives Nothing when the argument is not an Outlook explorer.
            objSelection = myExplorer.Selection
            ' Only a single selection is tracked; a selection of several items connects nothing.
            If objSelection.Count = 1 Then
                Dim objItem As Object
                objItem = objSelection(1)

                ' The checks use the underscore interface types, so any other item kind falls to
                ' the release branch.
                Dim isMailItem As Boolean = TypeOf objItem Is Outlook._MailItem
                Dim isAppointmentItem As Boolean = TypeOf objItem Is Outlook._AppointmentItem
                Dim isTask As Boolean = TypeOf objItem Is Outlook._TaskItem
                If isMailItem = True Or isAppointmentItem = True Or isTask = True Then
                    strEntryID = objItem.EntryID
                    ' Items with an empty EntryID are keyed by Subject followed by received time,
                    ' the same rule as ConnectToInspectorItem.
                    If strEntryID = "" Then
                        strEntryID = objItem.Subject & GetReceivedTimeFromItem(objItem)
                    End If

                    ' An existing key means the item is already connected, so no second wrapper is
                    ' made and events are not hooked twice.
                    If Not dicOutlookItemEvents.ContainsKey(strEntryID) Then
                        ' The outlookItemEvents field only holds the latest wrapper; the
                        ' dictionary keeps one per key.
                        outlookItemEvents = New OutlookItemEventsClass(Me)
                        outlookItemEvents.ConnectTo(objItem, True)
                        dicOutlookItemEvents.Add(strEntryID, outlookItemEvents)
                    End If
                Else
                    ' Releases items of the kinds that are not tracked; tracked items are passed
                    ' to ConnectTo instead.
                    Runtime.InteropServices.Marshal.ReleaseComObject(objItem)
                End If
            End If
        Finally
            ' IsComObject is checked first because ReleaseComObject throws ArgumentException for a
            ' non-COM object.
            If Not objSelection Is Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(objSelection) Then
                Runtime.InteropServices.Marshal.ReleaseComObject(objSelection)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Connects the item shown in an inspector, using the same dictionary and key rule as
    ''' ConnectToSelectedItem. Here, though, EntryID is read under Resume Next: if that read fails,
    ''' strEntryID stays empty and the empty-key check skips the connection.
    ''' </summary>
    Private Sub ConnectToInspectorItem(ByVal inspector As Object)
10:     On Error GoTo ErrorHandler

20:     If dicOutlookItemEvents Is Nothing Then Exit Sub

30:     Dim objItem As Object = Nothing
40:     Dim strEntryID As String = ""
        ' If TryCast yields Nothing, reading CurrentItem raises and control goes to the error
        ' handler.
        Dim objInspector As Outlook._Inspector
50:     objInspector = TryCast(inspector, Outlook._Inspector)
60:     objItem = objInspector.CurrentItem
        ' Only mail, appointment and task items are connected; any other CurrentItem passes
        ' through with no effect.
        Dim IsMailItem As Boolean = TypeOf objItem Is Outlook._MailItem
        Dim IsAppointmentItem As Boolean = TypeOf objItem Is Outlook._AppointmentItem
        Dim isTask As Boolean = TypeOf objItem Is Outlook._TaskItem
70:     If IsMailItem = True Or IsAppointmentItem = True Or isTask = True Then
80:         On Error Resume Next
90:         strEntryID = objItem.EntryID
100:        If Err.Number = 0 Then
110:            If strEntryID = "" Then
120:                strEntryID = objItem.Subject & GetReceivedTimeFromItem(objItem)
130:            End If
140:        End If
150:        Err.Clear()
160:        On Error GoTo ErrorHandler
170:        If strEntryID <> "" Then
180:            If Not dicOutlookItemEvents.ContainsKey(strEntryID) Then
190:                outlookItemEvents = New OutlookItemEventsClass(Me)
200:                outlookItemEvents.ConnectTo(objItem, True)
210:                dicOutlookItemEvents.Add(strEntryID, outlookItemEvents)
220:            End If
230:        End If
240:    End If
250:    Exit Sub
' Reports any error outside the Resume Next window, with Erl giving the numeric label of the
' failing step.
ErrorHandler:
260:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Toolbar.ConnectToInspectorItem")
    End Sub

    ''' <summary>
    ''' Closing an inspector removes the events wrapper for its item.
    ''' </summary>
    Private Sub adxOutlookEvents_InspectorClose(sender As Object, inspector As Object, folderName As String) Handles adxOutlookEvents.InspectorClose
        DisconnectItemFromOutlook(inspector)
    End Sub

    ''' <summary>
    ''' Removes the events entry for the item in a closing inspector. The key is built exactly as in
    ''' ConnectToInspectorItem. ConnectToSelectedItem uses the same rule for items with an empty
    ''' EntryID.
    ''' </summary>
    Private Sub DisconnectItemFromOutlook(ByVal inspector As Object)
10:     On Error GoTo ErrorHandler

        If dicOutlookItemEvents Is Nothing Then Exit Sub

20:     Dim objItem As Object = Nothing
30:     Dim strEntryID As String = ""

        ' Fetches the item from the closing inspector so its key can be rebuilt.
        Dim objInspector As Outlook._Inspector
40:     objInspector = TryCast(inspector, Outlook._Inspector)
50:     objItem = objInspector.CurrentItem

        Dim IsMailItem As Boolean = TypeOf objItem Is Outlook._MailItem
        Dim IsAppointmentItem As Boolean = TypeOf objItem Is Outlook._AppointmentItem
        Dim isTask As Boolean = TypeOf objItem Is Outlook._TaskItem
70:     If IsMailItem = True Or IsAppointmentItem = True Or isTask = True Then
            ' If reading EntryID fails, Err.Number is nonzero, the lookup is skipped and any
            ' wrapper for the item stays in the dictionary.
            On Error Resume Next
80:         strEntryID = objItem.EntryID
            If Err.Number = 0 Then
                ' After a successful read, errors in the lookup and removal go to the handler
                ' again.
                On Error GoTo ErrorHandler
90:             If strEntryID = "" Then
                    ' This must match the connect side exactly. With EntryID empty, Subject
                    ' "Report" and a received-time string T, the key is "Report" & T, so a lookup
                    ' with any other format would miss.
                    strEntryID = objItem.Subject & GetReceivedTimeFromItem(objItem)
                End If
100:            If strEntryID <> "" Then
120:                If dicOutlookItemEvents.ContainsKey(strEntryID) Then
140:                    outlookItemEvents = dicOutlookItemEvents(strEntryID)
150:                    If Not outlookItemEvents Is Nothing Then
170:                        outlookItemEvents.RemoveConnection()
180:                        outlookItemEvents = Nothing
190:                    End If
200:                    dicOutlookItemEvents.Remove(strEntryID)
210:                End If
220:            End If
            End If
            ' Clears a leftover error from a failed EntryID read so it does not carry past this
            ' block.
            Err.Clear()

230:    End If
        ' The item reference is released whatever its type, after the wrapper has been removed.
        mOutlookCode.ReleaseCOM(objItem, True)
250:    objItem = Nothing
260:    Exit Sub
' Reports errors from the inspector cast, CurrentItem, and the lookup and removal steps.
ErrorHandler:
270:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Toolbar.DisconnectItemFromOutlook")
    End Sub


    ''' <summary>
    ''' Explorer button that combines the selected items through the merge-mode export path.
    ''' </summary>
    Private Sub cmdExportRibbonMergeAllPDF_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdCombineSelectedItemsIntoOnePDF.OnClick
        ExportSelectedItemsMergeMode(False)
    End Sub

    ''' <summary>
    ''' Explorer PDF export in single mode, with the export mode left as NotSet.
    ''' </summary>
    Private Sub dnExportPopup_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdSaveAsPDF.OnClick
        ExportSelectedItemsSingleMode(wdFormatPDF, mGlobal.enPDFExportMode.NotSet, False)
    End Sub
    ''' <summary>
    ''' Same arguments as the export button, but the result goes to the forward-as-attachment path.
    ''' </summary>
    Private Sub dnForwardPopup_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdForwardAsPDF.OnClick
        AttachAndForwardSelectedItemsSingleMode(wdFormatPDF, mGlobal.enPDFExportMode.NotSet, False)
    End Sub


    Private Sub cmdAutomationExportRibbon_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdAutomaticExport.OnClick
        AutomationDocuments()
    End Sub

    Private Sub cmdSettings_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdSettings.OnClick
        ShowSettings()
    End Sub
    Private Sub cmdRegisterRibbon_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdRegisterRibbon.OnClick
        ShowRegister()
    End Sub

    Private Sub cmdHelpPDF_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdHelpPDF.OnClick
        OpenHelpPDFFile()
    End Sub
    Private Sub cmdPurchaseNowRibbon_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdPurchaseNowRibbon.OnClick
        mUrl.PurchaseUrl()
    End Sub
    Private Sub cmdVideoTourRibbon_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdVideoTourRibbon.OnClick
        mUrl.VideoUrl()
    End Sub
    Private Sub cmdProductPageRibbon_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdProductPageRibbon.OnClick
        mUrl.ProductUrl()
    End Sub

    Private Sub cmdAboutRibbon_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdAboutRibbon.OnClick
        ShowAbout()
    End Sub

    ''' <summary>
    ''' Inspector-ribbon button; it calls subSaveToFile with the same format and mode arguments as
    ''' the explorer export button.
    ''' </summary>
    Private Sub cmdExportPopupInspector_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdSaveAsPDF_I.OnClick
        subSaveToFile(wdFormatPDF, mGlobal.enPDFExportMode.NotSet, False)
    End Sub

    ''' <summary>
    ''' Inspector-ribbon forward button; it calls subAttachAndForward with the same arguments as the
    ''' explorer forward button.
    ''' </summary>
    Private Sub cmdPopupForwardInspector_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdForwardAsPDF_I.OnClick
        subAttachAndForward(wdFormatPDF, mGlobal.enPDFExportMode.NotSet, False)
    End Sub

    ''' <summary>
    ''' Appends to an existing PDF using the MergedEmailAttachments2 mode.
    ''' </summary>
    Private Sub cmdAppendInspectorPDF_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdAddAsPdfPages_I.OnClick
        AddToExistingPdfFile(mGlobal.enPDFExportMode.MergedEmailAttachments2)
    End Sub

    ''' <summary>
    ''' Rebuilds the watermark dropdown from the templates folder. A blank " " entry is index 0,
    ''' followed by one entry per file ending in .wprofile (checked case-insensitively) with the
    ''' extension removed. For example, Draft.wprofile, notes.txt and Final.WPROFILE give " ",
    ''' "Draft", "Final". An empty or missing folder path exits before the blank entry is added,
    ''' leaving the combo with no items. A folder with no files exits after the blank entry is
    ''' added, so no selection is set.
    ''' </summary>
    Public Sub UpdateWatermarkComboBox()
10:     On Error GoTo ErrorHandler

        Dim intOldItem As Integer
        ' Disposes each old ribbon item before Clear drops the references, counting down from the
        ' last index.
        For intOldItem = cmbDefaultWatermark.Items.Count - 1 To 0 Step -1
            cmbDefaultWatermark.Items(intOldItem).Dispose()
        Next
20:     cmbDefaultWatermark.Items.Clear()
30:     Dim strTemplatesFolder As String = GetTemplatesFolder()

40:     Dim folders As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing

50:     If strTemplatesFolder = "" Then Exit Sub
60:     If My.Computer.FileSystem.DirectoryExists(strTemplatesFolder) = False Then Exit Sub

70:     Dim aMenuButton As Object = Nothing

80:     aMenuButton = New AddinExpress.MSO.ADXRibbonItem(Me.components)
90:     aMenuButton.caption = " "
100:    cmbDefaultWatermark.Items.Add(aMenuButton)

110:    Dim strFileName As String = ""
120:    folders = Global.PeldeNor.EmailToPDFAddin.My.Computer.FileSystem.GetFiles(strTemplatesFolder)
130:    If folders Is Nothing Then Exit Sub
140:    If folders.Count = 0 Then Exit Sub
150:    For Each foundFile As String In folders
160:        strFileName = GetFileNameWithoutExtension(foundFile)
170:        If LCase(Right(foundFile, Len(".wprofile"))) = ".wprofile" Then
180:            aMenuButton = New AddinExpress.MSO.ADXRibbonItem(Me.components)
190:            aMenuButton.Caption = strFileName
200:            cmbDefaultWatermark.Items.Add(aMenuButton)
210:        End If
220:    Next

230:    If objGlobalSettings Is Nothing Then
            ' The settings object is created and filled on demand if nothing has loaded it yet, so
            ' the saved default watermark can be read.
            objGlobalSettings = New cSettings
            objGlobalSettings.ReadSettings()
        End If

240:    If Trim(objGlobalSettings.DefaultTemplateWatermark1) <> "" Then
250:        cmbDefaultWatermark.SelectedItemIndex = GetIndexWatermarkIndex(objGlobalSettings.DefaultTemplateWatermark1)
260:    Else
270:        cmbDefaultWatermark.SelectedItemIndex = 0
280:    End If
290:    Exit Sub
' Errors here leave the dropdown as far as it was built, with the old items already disposed.
ErrorHandler:
300:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Toolbar.Explorer.UpdateWatermarkComboBox")
    End Sub
End Class
