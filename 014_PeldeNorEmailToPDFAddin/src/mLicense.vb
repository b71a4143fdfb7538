''' <summary>
''' The add-in's licence. Without a registered key it runs for CONST_TRIAL_DAYS days from its first
''' run on this computer (subMarkItem); a key is registered only when the licence server accepts it
''' (fLicense). The record is objGlobalSettings.strLicenseXML: &lt;License FirstRun Email Key /&gt;,
''' stored encrypted by cSettings.WriteRegLicense.
''' </summary>
Public Module mLicense
    ''' <summary>
    ''' True while the add-in may run: registered, or within the trial days.
    ''' </summary>
    Public blnEval As Boolean
    Public blnRegistered As Boolean
    Public IsEnterpriseLicense As Boolean
    Public strRegisteredEmail As String = ""
    Public strLicensedKey As String = ""
    Public intRemainingdays As Integer

    Public Const CONST_TRIAL_DAYS As Integer = 30
    ''' <summary>
    ''' The licence server; the setting LicenseServerUrl replaces it.
    ''' </summary>
    Public Const CONST_LICENSE_SERVER_URL As String = "https://www.peldenor.com/dbscripts/RegisterProduct2.php"

    ''' <summary>
    ''' Marks this computer's first run, where the trial starts, unless it is marked already. With
    ''' blnShowMessage the user is told the trial days.
    ''' </summary>
    Public Sub subMarkItem(ByVal blnShowMessage As Boolean)
        If objGlobalSettings.strLicenseXML <> "" Then Exit Sub
        objGlobalSettings.WriteRegLicense(New XElement("License", New XAttribute("FirstRun", Today.ToString("yyyy-MM-dd"))).ToString)
        If blnShowMessage Then PopupMessage("You can try " & TOOLBARNAME & " for " & CONST_TRIAL_DAYS & " days.")
    End Sub

    ''' <summary>
    ''' Reads the licence record into the state above and returns blnEval.
    ''' </summary>
    Public Function subGetLicense() As Boolean
        On Error GoTo L0
        Dim objRecord As XElement = XElement.Parse(objGlobalSettings.strLicenseXML)
        strRegisteredEmail = If(objRecord.@Email, "")
        strLicensedKey = If(objRecord.@Key, "")
        blnRegistered = strRegisteredEmail <> "" And strLicensedKey <> ""
        intRemainingdays = Math.Max(0, CONST_TRIAL_DAYS - CInt(DateDiff(DateInterval.Day, CDate(objRecord.@FirstRun), Today)))
        blnEval = blnRegistered Or intRemainingdays > 0
        Return blnEval
L0:
        blnRegistered = False
        blnEval = False
        Return False
    End Function

    Public Function IsTrialOver() As Boolean
        Return Not subGetLicense()
    End Function

    ''' <summary>
    ''' True when the licence lets the automatic export run; unless blnSilent, the user is told when
    ''' it doesn't.
    ''' </summary>
    Public Function IsProfessionalFunctionalityAllowed(ByVal blnSilent As Boolean) As Boolean
        If blnRegistered Or subGetLicense() Then Return True
        If Not blnSilent Then PopupMessage("The trial period is over. Register " & TOOLBARNAME & " to use this function.")
        Return False
    End Function

    ''' <summary>
    ''' Asks the licence server to activate strKey for strEmail and stores them when it accepts.
    ''' Returns the server's answer, "" when it could not be reached.
    ''' </summary>
    Public Function fncActivateLicense(ByVal strEmail As String, ByVal strKey As String) As String
        On Error GoTo L0
        Dim strAnswer As String
        Using objClient As New WebClient
            strAnswer = objClient.DownloadString(ReadSettingFromRegistry("", "LicenseServerUrl", CONST_LICENSE_SERVER_URL) & "?App=EPO&Email=" & Uri.EscapeDataString(strEmail) &
                                                 "&Key=" & Uri.EscapeDataString(strKey) & "&Build=" & fncAppVersion())
        End Using
        If InStr(strAnswer, "RegistrationSuccessful") > 0 Then
            Dim objRecord As XElement = XElement.Parse(objGlobalSettings.strLicenseXML)
            objRecord.SetAttributeValue("Email", strEmail)
            objRecord.SetAttributeValue("Key", strKey)
            objGlobalSettings.WriteRegLicense(objRecord.ToString)
            subGetLicense()
        End If
        Return strAnswer
L0:
        Return ""
    End Function
End Module
