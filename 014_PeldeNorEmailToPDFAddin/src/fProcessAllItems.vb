' Lets the user choose whether to export every item in a set of newly monitored Outlook folders.
' PromptToProcess fills the list from objNewFoldersList and reports whether anything is there.
' When optNew1 is chosen, Proceed resolves each folder path to a MAPIFolder and passes it to
' ProcessAllItemsToOwnDocuments. That method saves each item, writes one ConvertFile entry per
' item into an XML file in a temp folder, and starts a separate process with that file's path. The
' shared flag blnStopProcessing is cleared on load and set by Cancel, and it ends either loop
' early.
Option Explicit On
Option Strict On

Imports PeldeNor.EmailToPDFHelper
Imports AddinExpress.MSO
Imports System.Runtime.InteropServices
Imports System.Xml
Imports PeldeNor.EmailToPDFHelper.mGlobal

Public Class fProcessAllItems

    ''' <summary>
    ''' Must be assigned before PromptToProcess or Proceed runs, because both read dicList without a
    ''' Nothing check and an unset list would drop into their error handlers.
    ''' </summary>
    Public objNewFoldersList As cMonitoredFolders


    ''' <summary>
    ''' Each export loop calls Application.DoEvents, so this click can be handled during a run; the
    ''' loops see the flag at their next check and exit.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        blnStopProcessing = True
        Me.Close()
    End Sub

    Private Sub cmdProceed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProceed.Click
        Call Automatic_Export()
    End Sub


    ''' <summary>
    ''' Shows a warning and stops until one option is chosen; with optNew2 it only closes the form.
    ''' Errors while resolving a folder path are swallowed, so an unresolvable folder is skipped
    ''' instead of ending the batch.
    ''' </summary>
    Private Sub Automatic_Export()
10:     On Error GoTo L1
        ' Cleared first so a warning from an earlier click does not linger once an option is
        ' chosen.
        lblWarning.Text = ""
20:     If optNew1.Checked = False And optNew2.Checked = False Then
30:         lblWarning.Text = LANG_CHOOSE_OPTION_TO_CONTINUE
40:         Exit Sub
50:     End If

        Dim objSMF As cMonitoredFolder
        Dim oufCurrentFolderNew As Microsoft.Office.Interop.Outlook.MAPIFolder
60:     If optNew1.Checked = True Then
70:         If objNewFoldersList.dicList.Count > 0 Then
80:             For Each objSMF In objNewFoldersList.dicList.Values
90:                 If blnStopProcessing = True Then Exit For
110:                If objSMF.strFolderPath <> "" Then
120:                    Application.DoEvents()

130:                    On Error Resume Next
140:                    oufCurrentFolderNew = funcFolderFromPath(objSMF.strFolderPath, False)
150:                    Call Err.Clear()

160:                    On Error GoTo L1
170:                    If oufCurrentFolderNew Is Nothing = False Then
180:                        ProcessAllItemsToOwnDocuments(oufCurrentFolderNew, objSMF)
190:                    End If
200:                End If
210:            Next

220:        End If

230:    End If

240:    oufCurrentFolderNew = Nothing

250:    Me.Close()

260:    Exit Sub
' Reports through the shared handler, with Erl giving the numbered line that failed; the form
' stays open in this case.
L1:
270:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fProcessAllItems.Automatic_Export")


    End Sub



    ''' <summary>
    ''' Saves every item in the folder and collects a conversion job for each one, then hands the
    ''' whole batch to the external process in a single call instead of converting here.
    ''' </summary>
    Private Sub ProcessAllItemsToOwnDocuments(ByVal oufCurrentFolder As Microsoft.Office.Interop.Outlook.MAPIFolder, ByVal objFolderSetting As cMonitoredFolder)
        ' Counts each enumerated item, including Nothing ones, and serves as both the progress
        ' value and the suffix for duplicate names. For example, if the third item is named
        ' "Report" and an earlier item already stored "C:\Out\Report", the name becomes "Report3".
        Dim intCounter As Integer = 0 'file name has counter attached
10:     On Error GoTo L1
20:     Dim objConvertXML As XmlElement
        Dim objConvertXML2, objConvertXML3 As XmlNode
30:     Dim strXMLPath As String
40:     Dim intMaxCount As Integer
50:     Dim strNewAutoName As String
        Dim varCurrentItem As Object = Nothing
60:     Dim objXML As XmlDocument = Nothing

180:    On Error GoTo L1
190:    If objFolderSetting.intPDFType = enPDFExportMode.StandardOptions Then
200:    Else
210:    End If

220:    Dim strDestDir As String = objFolderSetting.strDestinationFolder

230:    Dim intWordConstant As mWordAutomation.typExportToFile = mWordAutomation.typExportToFile.ConvertToSelectedFormat

240:    Dim objSingleList As cSingleList

        ' Serves as the destination written to the XML and as the key stored in objSingleList for
        ' later duplicate checks.
        Dim strDesktopFolderPath As String
        Dim strNewPath As String
        Dim strSourceFilePath As String
250:    Dim strFinalPath As String
        ' Reset to "" for each item so a value from the previous item is not written into this
        ' item's AttachmentTempFolder if the save call leaves it unchanged.
        Dim strReturnedPath As String
260:    Dim strTempPrefix As String = ""

270:    Me.Cursor = Cursors.WaitCursor

280:    If oufCurrentFolder Is Nothing = False Then

290:        cmdProceed.Enabled = False

300:        objXML = New XmlDocument
310:        With objXML
320:            objConvertXML = .CreateElement("DocumentProcess")
330:        End With
            ' Sets the progress bar maximum; pb.Value takes intCounter, which rises once per
            ' enumerated item and so stays within this count.
            intMaxCount = oufCurrentFolder.Items.Count

340:        pb.Maximum = intMaxCount
350:        On Error Resume Next
360:        pb.Visible = True
370:        Err.Clear()
380:        On Error GoTo L1

390:        lblWarning.Text = LANG_PLEASE_WAIT

400:        objSingleList = New cSingleList

410:        For Each varCurrentItem In oufCurrentFolder.Items

420:            intCounter = intCounter + 1

430:            If blnStopProcessing = True Then Exit For
440:            Application.DoEvents()

450:            On Error GoTo L1

460:            If Not varCurrentItem Is Nothing Then

470:                strNewAutoName = GetAutoDefaultNameForDocument(varCurrentItem, objFolderSetting)

                    'Check there isn't a wrong file name
480:                strFinalPath = fncClearEndSlash(strDestDir) & "\" & GetValidWindowsFileName(strNewAutoName)

490:                If objSingleList.dicList.ContainsKey(strFinalPath) = True Then
500:                    strNewAutoName = strNewAutoName & intCounter
510:                End If

520:                If strNewAutoName = "" Then
                        ' The empty-name check runs after the duplicate check, so an empty name
                        ' gets only the counter suffix: item 5 with no name becomes "Unnamed5".
                        strNewAutoName = "Unnamed" & intCounter
                    End If
                    ' Taken from the final name, including any suffix, and written out below as
                    ' AttachmentPrefix.
                    strTempPrefix = fncGetFileName(strNewAutoName)

530:                pb.Value = intCounter

540:                strNewPath = fncClearEndSlash(strDestDir) & "\" & GetValidWindowsFileName(strNewAutoName)

550:                strDesktopFolderPath = fncClearEndSlash(strNewPath)
560:                strReturnedPath = ""

570:                strSourceFilePath = SaveDocumentFromSpecfiedPath(varCurrentItem, strDesktopFolderPath, intWordConstant, False, False, False, True, False, strReturnedPath, objFolderSetting.intPDFType, False, Nothing)

580:                objConvertXML2 = objConvertXML.AppendChild(objXML.CreateElement("ConvertFile"))
590:                objConvertXML3 = objConvertXML2.AppendChild(objXML.CreateElement("Format"))
600:                objConvertXML3.InnerText = CStr(intWordConstant)
610:                objConvertXML3 = objConvertXML2.AppendChild(objXML.CreateElement("SourceFile"))
620:                objConvertXML3.InnerText = strSourceFilePath

630:                objConvertXML3 = objConvertXML2.AppendChild(objXML.CreateElement("DestinationFile"))
640:                objConvertXML3.InnerText = strDesktopFolderPath

650:                objConvertXML3 = objConvertXML2.AppendChild(objXML.CreateElement("AttachmentTempFolder"))
660:                objConvertXML3.InnerText = strReturnedPath

                    ' Each ConvertFile holds Format, SourceFile, DestinationFile,
                    ' AttachmentTempFolder and AttachmentPrefix in that order; the external
                    ' process receives only this file's path, so these element names are its
                    ' input.
                    objConvertXML3 = objConvertXML2.AppendChild(objXML.CreateElement("AttachmentPrefix"))
                    objConvertXML3.InnerText = strTempPrefix

670:                If objSingleList.dicList.ContainsKey(strDesktopFolderPath) = False Then
680:                    objSingleList.dicList.Add(strDesktopFolderPath, strDesktopFolderPath)
690:                End If
700:                On Error Resume Next
710:                Marshal.ReleaseComObject(varCurrentItem)

720:                GC.Collect()
730:                GC.WaitForPendingFinalizers()
740:                GC.Collect()
750:                GC.WaitForPendingFinalizers()
760:                Call Err.Clear()
770:            End If

780:        Next
790:        objSingleList.dicList.Clear()
800:        objSingleList = Nothing

810:        objXML.AppendChild(objConvertXML)

820:        strXMLPath = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"

830:        On Error Resume Next
840:        objXML.Save(strXMLPath)
850:        Call Err.Clear()

860:        If My.Computer.FileSystem.FileExists(strXMLPath) = True Then
870:            subExecute("PeldeNor.EmailToPDFProcess", EncodeFriendlyCommandParameter(strXMLPath) & "|" & CStr(0) & "|" & CStr(objFolderSetting.intPDFType) & "|" & CStr(0) & "|" & CStr(0) & "|" & CStr(1) & "||", "")
880:        End If


890:    End If
940:    lblWarning.Text = LANG_SUCCESS_PROCESS
' Reached both after success and from L1 through GoTo, so the cursor, progress bar and Proceed
' button are restored either way. The success message sits before this label and is skipped on
' error.
L0:
900:    objXML = Nothing
910:    objConvertXML = Nothing
920:    objConvertXML3 = Nothing
930:    objConvertXML2 = Nothing

950:    Me.Cursor = Cursors.Default
960:    On Error Resume Next
970:    pb.Visible = False
980:    Call Err.Clear()

990:    cmdProceed.Enabled = True
        ' Items were already released inside the loop; this releases whatever reference the loop
        ' variable still holds.
        ReleaseCOM(varCurrentItem, True)
1000:   varCurrentItem = Nothing

1010:   Exit Sub
' Restores the cursor and clears the label before reporting, then jumps to L0 for the shared
' cleanup.
L1:
1020:   Me.Cursor = Cursors.Default
        lblWarning.Text = ""

1030:   Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fBatchExport.cmdProcess_Click")

1040:   GoTo L0
    End Sub

    ''' <summary>
    ''' Adds each monitored folder path to lstNew and returns True only when the list ends up
    ''' non-empty. With no folders it disables the option controls and returns False. On an error it
    ''' returns the default, False.
    ''' </summary>
    Public Function PromptToProcess() As Boolean
10:     On Error GoTo L0
20:     If objNewFoldersList.dicList.Count > 0 Then
            Dim objSMF As cMonitoredFolder
30:         For Each objSMF In objNewFoldersList.dicList.Values
50:             lstNew.Items.Add(objSMF.strFolderPath)
60:         Next
70:     Else
80:         lblNew.Enabled = False
90:         lblNew2.Enabled = False
100:        lstNew.Enabled = False
110:        optNew1.Enabled = False
120:        optNew2.Enabled = False

130:    End If

140:    If lstNew.Items.Count = 0 Then
150:        PromptToProcess = False
160:    Else
170:        PromptToProcess = True

180:    End If
190:    Exit Function
L0:
200:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fProcessAllItems.PromptToProcess")
    End Function



    ''' <summary>
    ''' The flag is reset on every load so a Cancel from an earlier showing does not stop a new run;
    ''' the rest assigns localized captions.
    ''' </summary>
    Private Sub fProcessAllItems_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        blnStopProcessing = False
        Me.Text = LANG_WHAT_DO_YOU_WANT_TO_DO
        Me.lblNew.Text = LANG_NEW_FOLDERS_FOR_AUTO_DOC
        Me.cmdProceed.Text = LANG_PROCEED
        Me.cmdCancel.Text = LANG_CANCEL
        Me.lblNew2.Text = LANG_NEW_FOLDERS_FOR_AUTO_DOC2
        Me.optNew1.Text = LANG_PROCESS_ITEMS_IN_FOLDER
        Me.optNew2.Text = LANG_optNothing
    End Sub
End Class
