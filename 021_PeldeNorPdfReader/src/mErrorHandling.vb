' Shows a diagnostic error report in one shared report dialog, or opens an Outlook mail draft that
' carries report text. The detailed handler builds the report from the error details passed in
' plus the current Err source. The text overload takes a prebuilt report and fills in the version
' placeholder. Any failure inside these routines is swallowed so reporting cannot raise a new
' error.
Option Explicit On

Public Module mErrorHandling

    Public strErrorMessage As String

    ''' <summary>
    ''' One form instance is reused by both handlers for the module's lifetime.
    ''' </summary>
    Private ReadOnly fErrorReport As New frmErrorReport

    Public Sub subGlobalErrorHandler(strErrorDescription As String, intErrorNumber As Long, intErrorLine As Integer, strSubRoutine As String)

        ' Read before Err.Clear below, which would otherwise wipe the source of the error being
        ' reported.
        Dim strErrSource As String = Err.Source

        On Error GoTo Err_Handler

        Err.Clear()

        Dim strApp As String = mMain.TOOLBARNAME & ": " & fncAppVersion() & vbCrLf

        strApp &= "At Line: " & intErrorLine & vbCrLf
        strApp &= "In Function: " & strSubRoutine & vbCrLf
        strApp &= "Source: " & strErrSource & vbCrLf
        strApp &= "Exception Number: " & intErrorNumber & vbCrLf
        strApp &= "Exception Description: " & strErrorDescription & vbCrLf

        strApp &= "OS:" & My.Computer.Info.OSVersion & " (" & My.Computer.Info.OSPlatform & ")" & vbCrLf

        strApp &= "Module Version: " & fncAppVersion() & vbCrLf & vbCrLf

        With fErrorReport

            ' ShowDialog blocks the caller until the user closes the report.
            .lblBuild.Text = "Build " & fncAppVersion() : .lblTitle.Text = mMain.TOOLBARNAME : .txtReport.Text = strApp : .ShowDialog()

        End With


Exit_Function:
        Exit Sub

Err_Handler:
        Err.Clear()
        Resume Exit_Function

    End Sub

    Public Sub subGlobalErrorHandler(strToSend As String)

        On Error GoTo Err_Handler

        Dim strApp = strToSend

        ' A count of -1 replaces every occurrence of the placeholder, not just the first.
        strApp = Replace(strApp, "[APP_VERSION]", fncAppVersion,, -1)

        With fErrorReport
            .lblBuild.Text = "Build " & fncAppVersion() : .lblTitle.Text = mMain.TOOLBARNAME : .txtReport.Text = strApp : .ShowDialog()
        End With

Exit_Function:
        Exit Sub

Err_Handler:
        Err.Clear()
        Resume Exit_Function

    End Sub

    Public Sub subOpenEmail(ByVal strToSend As String)

        'code to use the mail plugin to send an email with spreadsheet details
        On Error Resume Next

        subGetOutlook(mOutlookCode.OlItemType.olMailItem)

        Dim oMail As Object

        ' When oua is Nothing, no mail is created and the sub ends silently.
        If oua IsNot Nothing Then

            oMail = oua.CreateItem(mOutlookCode.olMailItem)

            With oMail

                .To = "errors@mailhost.example"
                .Subject = "Exception: " & mMain.TOOLBARNAME & " " & fncAppVersion()
                .Body = strToSend

                On Error Resume Next
                ' Clearing here means the check below only sees failures from Save or Display.
                Err.Clear()
                .Save() : .Display()

            End With
            oMail = Nothing

            If Err.Number <> 0 Then

                MsgBox("Failed to send error email using Outlook", vbCritical, mMain.TOOLBARNAME)

            End If

        End If

        'releasing the objects from memory
        oMail = Nothing

    End Sub

End Module
