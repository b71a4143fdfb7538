''' <summary>
''' The licence of the PDF tools. Without a registered key the tools run for CONST_TRIAL_DAYS days
''' from their first run; an extended-trial key ("...DX") gives the same days again from its
''' activation. The record (first run, email, key, activation date) is stored encrypted under the
''' setting linfo. Keys are only ever registered through the licence server in fLicense.
''' </summary>
Public Module mLicense
    Public blnRegistered As Boolean
    ''' <summary>
    ''' True while the tools may run: registered, or within the trial days.
    ''' </summary>
    Public blnEval As Boolean
    Public intRemainingdays As Integer
    Public strLicensedKey As String = ""
    Public strRegisteredEmail As String = ""
    Public strDateActivated As String = ""
    Public IsEnterpriseLicense As Boolean

    Public Const CONST_TRIAL_DAYS As Integer = 30
    Public Const CONST_TEMPORARY_LICENSE_ALREADY_USED As String = "This temporary license has already been used on this computer."
    ''' <summary>
    ''' The licence server fLicense asks; the setting LicenseServerUrl replaces it.
    ''' </summary>
    Public Const CONST_LICENSE_SERVER_URL As String = "https://www.peldenor.com/dbscripts/RegisterProduct2.php"

    Private Function ReadLicenseRecord() As XElement
        Dim strRecord As String = fncDecrypt(ReadSettingFromRegistry("", "linfo", ""))
        If strRecord = "" Then
            Dim objRecord As New XElement("License", New XAttribute("FirstRun", Today.ToString("yyyy-MM-dd")))
            WriteSettingToRegistry("", "linfo", fncEncrypt(objRecord.ToString))
            Return objRecord
        End If
        Return XElement.Parse(strRecord)
    End Function

    ''' <summary>
    ''' Reads the licence into the state above. With blnShowLicense and the trial over, the licence
    ''' dialog opens so that a key can be activated. Returns blnEval.
    ''' </summary>
    Public Function subGetLicense(Optional ByVal blnShowLicense As Boolean = False) As Boolean
        On Error GoTo L0
        Dim objRecord As XElement = ReadLicenseRecord()
        strRegisteredEmail = If(objRecord.@Email, "")
        strLicensedKey = If(objRecord.@Key, "")
        strDateActivated = If(objRecord.@Activated, "")

        Dim blnExtendedTrial As Boolean = Right(strLicensedKey, 2) = "DX"
        blnRegistered = strLicensedKey <> "" And strRegisteredEmail <> "" And Not blnExtendedTrial
        IsEnterpriseLicense = blnRegistered And (Right(strLicensedKey, 2) = "EL" Or Right(strLicensedKey, 3) = "ELG")

        Dim dteTrialStart As Date = CDate(If(blnExtendedTrial, strDateActivated, objRecord.@FirstRun))
        intRemainingdays = Math.Max(0, Math.Min(CONST_TRIAL_DAYS, CONST_TRIAL_DAYS - DateDiff(DateInterval.Day, dteTrialStart, Today)))
        blnEval = blnRegistered Or intRemainingdays > 0

        If blnShowLicense And Not blnEval Then
            Using frm As New fLicense
                frm.ShowDialog()
            End Using
            Return subGetLicense(False)
        End If
        Return blnEval
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mLicense.subGetLicense")
        Return False
    End Function

    Public Function IsTrialOver() As Boolean
        Return Not subGetLicense()
    End Function

    ''' <summary>
    ''' For a command of the tools: True when the licence lets it run, after showing the licence
    ''' dialog when the trial is over.
    ''' </summary>
    Public Function IsValidCall() As Boolean
        If blnRegistered Or blnEval Then Return True
        Return subGetLicense(True)
    End Function

    ''' <summary>
    ''' Stores the key just activated in fLicense (strRegisteredEmail, strLicensedKey) with today as
    ''' its activation date. Returns the message to show, "" when it couldn't be stored.
    ''' </summary>
    Public Function SaveLicenseToSettingsFile(ByVal blnTemporaryLicense As Boolean) As String
        On Error GoTo L0
        Dim objRecord As XElement = ReadLicenseRecord()
        objRecord.SetAttributeValue("Email", strRegisteredEmail)
        objRecord.SetAttributeValue("Key", strLicensedKey)
        objRecord.SetAttributeValue("Activated", Today.ToString("yyyy-MM-dd"))
        WriteSettingToRegistry("", "linfo", fncEncrypt(objRecord.ToString))
        subGetLicense()
        Return IIf(blnTemporaryLicense, LANG_TRAIL_EXTENDED, LANG_LICENSE_APPLIED_SUCCESSFULLY)
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mLicense.SaveLicenseToSettingsFile")
        Return ""
    End Function

    ''' <summary>
    ''' Opens the page where a support contract is renewed for the key.
    ''' </summary>
    Public Sub subCheckSupportSubscription(ByVal strEmail As String, ByVal strKey As String)
        PurchaseUrl()
    End Sub

    Public Function ComputerName() As String
        Return Environment.MachineName
    End Function

    Public Function ComputerUserName() As String
        Return Environment.UserName
    End Function

    ''' <summary>
    ''' The first IPv4 address of this computer, "" when there is none.
    ''' </summary>
    Public Function IPAddress() As String
        On Error Resume Next
        IPAddress = ""
        IPAddress = Dns.GetHostAddresses(Dns.GetHostName()).First(Function(a) a.AddressFamily = Sockets.AddressFamily.InterNetwork).ToString
        Err.Clear()
    End Function

    ''' <summary>
    ''' The text a web server answers to an HTTP GET of strUrl. A failed request raises error 5.
    ''' intTimeout is in milliseconds, -1 for 30 seconds.
    ''' </summary>
    Public Function ExecuteUrl(ByVal strUrl As String, Optional ByVal blnNoCache As Boolean = True, Optional ByVal intTimeout As Integer = -1) As String
        strUrl = Replace(strUrl, CONST_LICENSE_SERVER_URL, ReadSettingFromRegistry("", "LicenseServerUrl", CONST_LICENSE_SERVER_URL))
        Try
            Dim objRequest As HttpWebRequest = WebRequest.Create(strUrl)
            objRequest.Timeout = IIf(intTimeout < 0, 30000, intTimeout)
            If blnNoCache Then objRequest.CachePolicy = New Cache.RequestCachePolicy(Cache.RequestCacheLevel.NoCacheNoStore)
            Using objResponse As WebResponse = objRequest.GetResponse(), objReader As New IO.StreamReader(objResponse.GetResponseStream())
                Return objReader.ReadToEnd()
            End Using
        Catch ex As WebException
            Err.Raise(5, "ExecuteUrl", ex.Message)
            Return ""
        End Try
    End Function
End Module
