''' <summary>
''' Shows and changes the application's license state in one form with two overlapping frames, a
''' trial/key-entry frame and a registered-details frame. subApplyLicense makes one of them visible,
''' chosen by the shared blnRegistered flag. Activation flows from cmdActivate_Click through
''' fncActivateLicense. That function accepts two built-in email/key pairs offline and otherwise
''' sends the email, key and machine details to a registration service, then interprets the reply
''' text. A successful key is written into the shared strLicensedKey and strRegisteredEmail globals
''' before SaveLicenseToSettingsFile is called, and the key's trailing letters decide both the
''' edition text and the product code sent in the request.
''' </summary>
Public Class fLicense

    ''' <summary>
    ''' Lays out and fills the form for the current license. Both frames are hidden and moved to the
    ''' top-left corner, so whichever one is then shown occupies the same spot. Unregistered users
    ''' get trial text with intRemainingdays substituted for [X]. Registered users get the key,
    ''' email, activation date, edition text and strMessage, which lets a caller show a success
    ''' note. Errors go to the global handler tagged ApplyLicense.
    ''' </summary>
    Public Sub subApplyLicense(Optional ByVal strMessage As String = "")
10:     On Error GoTo L0
20:     frameLicenseRegistered.Visible = False
30:     frameLicenseTrial.Visible = False
40:     frameLicenseTrial.Top = 0
50:     frameLicenseTrial.Left = 0
60:     frameLicenseRegistered.Left = 0
70:     frameLicenseRegistered.Top = 0
80:     lblEmail.Text = LANG_REGISTERED_EMAIL
90:     lblKey.Text = LANG_REGISTREATION_KEY
100:    cmdActivate.Text = LANG_ACTIVATE
110:    cmdBuyNow.Text = LANG_PURCHASE_LICENSE
120:    lblNote.Text = LANG_LICENSE_NOTE
130:    lblRegisteredVersion.Text = LANG_LICENSE_INFORMATION
140:    lblRegisteredTo.Text = LANG_REGISTERED_EMAIL
150:    cmdExit.Text = LANG_EXIT
160:    cmdChangeLicense.Text = LANG_RESET
170:    If blnRegistered = False Then
180:        Me.Text = LANG_REGISTER
190:        lblLicenseDesc.Text = Replace(LANG_LICENSE_DESC, "[X]", 30)
200:        lblTrialDays.Text = Replace(LANG_DAYS_LEFT, "[X]", intRemainingdays)
210:        frameLicenseTrial.Visible = True
220:    Else
230:        Me.Text = LANG_LICENSE_INFORMATION
240:        txtLicenseKey.Text = strLicensedKey
250:        txtRegisteredUser.Text = strRegisteredEmail
260:        lblActivatedDate.Text = strDateActivated
270:        txtEdition.Text = GetLicenseDescription()
280:        lblSuccess.Text = strMessage
290:        frameLicenseRegistered.Visible = True
300:    End If
        ' Runs after both branches, so the window title always ends up as TOOLBARNAME and replaces
        ' the titles set above.
        Me.Text = TOOLBARNAME
310:    Exit Sub
L0:
320:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "ApplyLicense")
End Sub

    ''' <summary>
    ''' Maps the license key's suffix to an edition description and returns an empty string when
    ''' blnRegistered is False. Suffixes are tested in order: ABCEL gives the country enterprise
    ''' text, ABCELG the global one (its last two letters are LG, not EL), and ABCDX the extended
    ''' trial text with the remaining days. Any unrecognised suffix falls back to the single-seat
    ''' description.
    ''' </summary>
    Private Function GetLicenseDescription() As String

10:     On Error GoTo L0
20:     Dim strReturn As String = ""
30:     If blnRegistered = True Then

40:         If Strings.Right(strLicensedKey, 2) = "EL" Then
50:             strReturn = "Country Enterprise License with Unlimited Seats"
60:         ElseIf Strings.Right(strLicensedKey, 3) = "ELG" Then
70:             strReturn = "Global Enterprise License with Unlimited Seats"
80:         ElseIf Strings.Right(strLicensedKey, 2) = "LE" Then
90:             strReturn = "Limited Team License with 20 Seats"
100:        ElseIf Strings.Right(strLicensedKey, 2) = "DX" Then
110:            strReturn = "Extended Trial license (" & intRemainingdays & " days remaining.)"
120:        ElseIf Strings.Right(strLicensedKey, 3) = "PRO" Then
130:            strReturn = "Individual license (Single Seat)"
140:        Else
150:            strReturn = "Individual license (Single Seat)"
160:        End If
170:    End If

180:    Return strReturn

L0:
200:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "GetLicenseDescription")
        ' On error the handler runs and the function yields Nothing rather than an empty string;
        ' callers assign the result straight to text properties.
        Return Nothing
    End Function

    ''' <summary>
    ''' Enables or disables the code, email and buy-now controls together. Passing False locks input
    ''' while activation talks to the server. Every non-error outcome of cmdActivate_Click passes
    ''' True again, except the EXPIRED path, which closes the form instead.
    ''' </summary>
    Private Sub subIdleProgressBar(ByVal blnProcess As Boolean)
10:     On Error Resume Next
30:     txtCode.Enabled = blnProcess
40:     txtRegisteredEmail.Enabled = blnProcess
50:     cmdBuyNow.Enabled = blnProcess
60:     Err.Clear()
    End Sub

    ''' <summary>
    ''' Validates the input, then activates. The built-in address check parses as (stored And
    ''' entered equal the first address) Or (stored And entered equal the second), because And binds
    ''' tighter than Or, so re-entering a temporary address already on record is refused.
    ''' fncActivateLicense returns an empty string for a rejected key, EXPIRED after showing its own
    ''' message, or otherwise the key. A key ending in DX counts as a trial extension and leaves
    ''' blnRegistered unchanged, while any other key sets blnRegistered and blnEval. The form closes
    ''' after saving whether or not SaveLicenseToSettingsFile returned a message.
    ''' </summary>
    Private Sub cmdActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdActivate.Click

10:     Dim strLicenseKey As String
20:     Dim blnTemporaryLicenseIsValid As Boolean
30:     On Error GoTo L0
40:     If Trim(txtCode.Text) = "" Or Trim(txtRegisteredEmail.Text) = "" Then
50:         lblWarning.Text = LANG_LICENSE_ENTER_AGAIN
60:     Else
70:         If LCase(strRegisteredEmail) = "demo@peldenor.com" And LCase(Trim(txtRegisteredEmail.Text)) = "demo@peldenor.com" _
                Or LCase(strRegisteredEmail) = "extendedtrial@peldenor.com" And LCase(Trim(txtRegisteredEmail.Text)) = "extendedtrial@peldenor.com" Then
80:             lblWarning.Text = CONST_TEMPORARY_LICENSE_ALREADY_USED
90:             Exit Sub
            End If
110:        Call subIdleProgressBar(False)
120:        strLicenseKey = fncActivateLicense(Trim(txtRegisteredEmail.Text), Trim(txtCode.Text))
130:        If strLicenseKey = "" Then
140:            Call subIdleProgressBar(True)
150:            lblWarning.Text = LANG_LICENSE_INVALID
160:        ElseIf strLicenseKey = "EXPIRED" Then
170:            Me.Close()
180:        Else
190:            Call subIdleProgressBar(True)
200:            strLicensedKey = strLicenseKey
210:            strRegisteredEmail = Trim(txtRegisteredEmail.Text)
220:            If Strings.Right(Trim(strLicenseKey), 2) = "DX" Then
230:                blnTemporaryLicenseIsValid = True
240:                blnEval = False
250:                TopMost = False
260:            Else
270:                blnRegistered = True
280:                blnEval = True
290:            End If
300:            Dim strMessage As String = SaveLicenseToSettingsFile(blnTemporaryLicenseIsValid)
310:            If strMessage <> "" Then
320:                Me.Hide()
330:                If blnTemporaryLicenseIsValid Then
340:                    PopupMessage(LANG_TRAIL_EXTENDED)
350:                Else
360:                    PopupMessage(LANG_LICENSE_APPLIED_SUCCESSFULLY)
370:                End If
380:            End If
390:            Me.Close()
400:        End If
410:    End If
420:    Exit Sub
L0:
430:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "cmdActivate.Click")

    End Sub

    ''' <summary>
    ''' Checks the email and key against two built-in pairs without any network call. The email
    ''' comparison ignores case, but the key must match exactly, including case and any surrounding
    ''' spaces. Any other input returns False.
    ''' </summary>
    Public Function fncIsLocalLicenses(ByVal strEmail As String, ByVal strKey As String) As Boolean

10:     On Error Resume Next
20:     Dim blnReturn As Boolean = False
30:     If LCase(strEmail) = "demo@peldenor.com" Then
40:         If strKey = "DSDH026MBSDX" Then
50:             blnReturn = True
60:         End If
70:     ElseIf LCase(strEmail) = "extendedtrial@peldenor.com" Then
80:         If strKey = "JHDG29KJVC1DX" Then
90:             blnReturn = True
100:        End If
190:    End If
200:    Err.Clear()
210:    Return blnReturn

    End Function

    ''' <summary>
    ''' Returns the trimmed key on success, EXPIRED when the server reports an expired support
    ''' contract or too many activations, and an empty string for every other outcome, including a
    ''' transport failure. Error trapping switches to Resume Next around ExecuteUrl so the network
    ''' error number can be inspected; error 5 shows a possible-reason message in lblFailedMessage.
    ''' For a reply of Maximum-Activation-Exceeded:3/2, the remainder splits on the slash into 3 and
    ''' 2, which fill the message; without a slash, both counts stay 0. For the expired-contract
    ''' reply, only the text before the first slash is shown.
    ''' </summary>
    Public Function fncActivateLicense(ByVal strRegisteredEmail As String, ByVal strLicenseKey As String) As String
10:     On Error GoTo L1
20:     Dim strReturn As String = ""
60:     Dim strRequestPageURL As String = ""
70:     Dim strReturnLicense As String = ""

30:     If fncIsLocalLicenses(strRegisteredEmail, strLicenseKey) = True Then
40:         strReturn = Trim(strLicenseKey)
50:     Else

80:         If iAppType = AppType.Converter Then
90:             If Strings.Right(strLicenseKey, 2) = "EL" Or Strings.Right(strLicenseKey, 2) = "LE" Then
                    ' The product code in the query depends on iAppType and the key suffix. EL or
                    ' LE keys use an enterprise code, and for the Converter a PRO key gets its own
                    ' code. Each request carries the email, key, computer name, user name, IP
                    ' address and build number as query parameters.
                    strRequestPageURL = "https://www.peldenor.com/dbscripts/RegisterProduct2.php?App=FPWEL&Email=" & strRegisteredEmail & "&Key=" & strLicenseKey & "&Computer=" & ComputerName() & "&User=" & ComputerUserName() & "&IP=" & IPAddress() & "&Build=" & fncAppVersion()
110:            ElseIf Strings.Right(strLicenseKey, 3) = "PRO" Then
120:                strRequestPageURL = "https://www.peldenor.com/dbscripts/RegisterProduct2.php?App=FPWPRO&Email=" & strRegisteredEmail & "&Key=" & strLicenseKey & "&Computer=" & ComputerName() & "&User=" & ComputerUserName() & "&IP=" & IPAddress() & "&Build=" & fncAppVersion()
130:            Else
100:                strRequestPageURL = "https://www.peldenor.com/dbscripts/RegisterProduct2.php?App=FPW&Email=" & strRegisteredEmail & "&Key=" & strLicenseKey & "&Computer=" & ComputerName() & "&User=" & ComputerUserName() & "&IP=" & IPAddress() & "&Build=" & fncAppVersion()
150:            End If
160:        ElseIf iAppType = AppType.Editor Then
170:            If Strings.Right(strLicenseKey, 2) = "EL" Or Strings.Right(strLicenseKey, 2) = "LE" Then
180:                strRequestPageURL = "https://www.peldenor.com/dbscripts/RegisterProduct2.php?App=APEWEL&Email=" & strRegisteredEmail & "&Key=" & strLicenseKey & "&Computer=" & ComputerName() & "&User=" & ComputerUserName() & "&IP=" & IPAddress() & "&Build=" & fncAppVersion()
190:            Else
200:                strRequestPageURL = "https://www.peldenor.com/dbscripts/RegisterProduct2.php?App=APEW&Email=" & strRegisteredEmail & "&Key=" & strLicenseKey & "&Computer=" & ComputerName() & "&User=" & ComputerUserName() & "&IP=" & IPAddress() & "&Build=" & fncAppVersion()
210:            End If
1601:       ElseIf iAppType = AppType.Studio Then
1701:           If Strings.Right(strLicenseKey, 2) = "EL" Or Strings.Right(strLicenseKey, 2) = "LE" Then
1801:               strRequestPageURL = "https://www.peldenor.com/dbscripts/RegisterProduct2.php?App=APSWEL&Email=" & strRegisteredEmail & "&Key=" & strLicenseKey & "&Computer=" & ComputerName() & "&User=" & ComputerUserName() & "&IP=" & IPAddress() & "&Build=" & fncAppVersion()
1901:           Else
2001:               strRequestPageURL = "https://www.peldenor.com/dbscripts/RegisterProduct2.php?App=APSW&Email=" & strRegisteredEmail & "&Key=" & strLicenseKey & "&Computer=" & ComputerName() & "&User=" & ComputerUserName() & "&IP=" & IPAddress() & "&Build=" & fncAppVersion()
2101:           End If
220:        End If

230:        On Error Resume Next
240:        strReturnLicense = ExecuteUrl(strRequestPageURL, True, -1)

250:        If Err.Number = 5 Then
260:            lblFailedMessage.Text = LANG_LICENSE_FAILED_POSSIBLE_REASON
270:        ElseIf Err.Number = 0 Then
280:            If InStr(1, strReturnLicense, "RegistrationSuccessful") > 0 Then
290:                strReturn = Trim(strLicenseKey)
300:            ElseIf InStr(1, strReturnLicense, "Support-Contract-Expired-On:") > 0 Then
310:                Dim strContractDate As String = ""
320:                strContractDate = Trim(Replace(strReturnLicense, "Support-Contract-Expired-On:", ""))
330:                Dim strTmp As Object
340:                strTmp = Split(strContractDate, "/")
350:                If UBound(strTmp) >= 0 Then
360:                    strContractDate = strTmp(0)
370:                End If
380:                Dim result = MsgBox("The Support Contract for this license had already expired on " & strContractDate & "." & vbCrLf & vbCrLf & "NOTE: You can no longer register this license key with this version of the product." & vbCrLf & vbCrLf & _
                    "Do you like to renew the Support Contract to enable registration of your license again?", MsgBoxStyle.Information Or vbYesNo, TOOLBARNAME)
390:                If result = MsgBoxResult.Yes Then
400:                    subCheckSupportSubscription(strRegisteredEmail, strLicenseKey)
410:                End If
420:                strReturn = "EXPIRED"
430:            ElseIf InStr(1, strReturnLicense, "Maximum-Activation-Exceeded:") > 0 Then
440:                Dim lngNumberOfActivations As Integer = 0
450:                Dim lngMaximumActivationLimit As Integer = 0
460:                Dim strNumberOfActivations As String = ""
470:                strNumberOfActivations = Replace(strReturnLicense, "Maximum-Activation-Exceeded:", "")
480:                Dim strNumActivations As Object
490:                strNumActivations = Split(strNumberOfActivations, "/")
500:                If UBound(strNumActivations) > 0 Then
510:                    lngNumberOfActivations = fNZ(strNumActivations(0), VariantType.Integer)
520:                    lngMaximumActivationLimit = fNZ(strNumActivations(1), VariantType.Integer)
530:                End If
540:                MsgBox("The number of activation of your license (" & lngNumberOfActivations & ") has already exceeded the maximum allowed limit (" & lngMaximumActivationLimit & ")." & vbCrLf & vbCrLf & "NOTE: You can no longer register this license key with this version of the product." & vbCrLf & vbCrLf & "Please contact support@peldenor.com for more assistance.", MsgBoxStyle.Information, TOOLBARNAME)
550:                strReturn = "EXPIRED"
560:            End If
570:        End If
580:    End If
590:    Return strReturn
600:    Exit Function
L1:
610:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fncActivateLicense")
        ' On the error path cmdActivate_Click compares this Nothing with an empty string, and in
        ' Visual Basic Nothing equals an empty string, so it is handled as an invalid key.
        Return Nothing
    End Function


    Private Sub fLicense_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Uses the default empty message, so the registered frame opens with a blank success
        ' label.
        Call subApplyLicense()
    End Sub

    Private Sub cmdBuyNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuyNow.Click
        Call PurchaseUrl()
    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Switches back to the entry frame so a different key can be activated. lblTrialDays shows the
    ''' current edition in place of the remaining-days count. blnRegistered and the stored key stay
    ''' as they are until a new activation through cmdActivate_Click replaces them.
    ''' </summary>
    Private Sub cmdChangeLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChangeLicense.Click
10:     On Error Resume Next
30:     Dim strMessage As String = GetLicenseDescription()
40:     lblTrialDays.Text = "You currently have " & strMessage
50:     lblLicenseDesc.Text = Replace(LANG_LICENSE_DESC, "[X]", 30)
60:     frameLicenseRegistered.Visible = False
70:     frameLicenseTrial.Visible = True
80:     Err.Clear()
    End Sub

End Class
