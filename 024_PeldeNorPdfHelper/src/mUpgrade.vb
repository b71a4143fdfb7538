''' <summary>
''' The check for a new version of the edition.
''' </summary>
Public Module mUpgrade
    ''' <summary>
    ''' Asks the update server (the setting UpdateUrl; the code names none) with the edition's
    ''' APP_CODE and build; it answers "latest version|release date". A newer version is offered in
    ''' frmUpdates, where Yes opens the download page. Unless blnSilent, a message also tells when this
    ''' is the latest version or when the server can't be asked.
    ''' </summary>
    Public Sub subCheckUpgrade(ByVal blnSilent As Boolean)
10:     On Error GoTo L0
20:     Dim arrAnswer() As String = Split(ExecuteUrl(ReadSettingFromRegistry("", "UpdateUrl", "") & "?App=" & APP_CODE & "&Build=" & fncAppVersion()), "|")
30:     If New Version(Trim(arrAnswer(0))) > New Version(fncAppVersion()) Then
40:         Using frm As New frmUpdates
50:             frm.lblProceed.Text = Replace(Replace(frm.lblProceed.Text, "[DATE]", Trim(arrAnswer(1))), "[LF]", "")
60:             If frm.ShowDialog() = DialogResult.Yes Then DownloadUrl()
70:         End Using
80:     ElseIf Not blnSilent Then
90:         MsgBox("You have the latest version of " & TOOLBARNAME & ".", MsgBoxStyle.Information, TOOLBARNAME)
100:    End If
110:    Exit Sub
L0:
120:    If Not blnSilent Then MsgBox("The check for a new version failed: " & Err.Description, MsgBoxStyle.Exclamation, TOOLBARNAME)
    End Sub
End Module
