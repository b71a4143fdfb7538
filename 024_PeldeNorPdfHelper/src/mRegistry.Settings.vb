''' <summary>
''' The product's settings under HKEY_CURRENT_USER\Software\PeldeNor\&lt;helper&gt;, one subkey per
''' section; the section "" is the key itself.
''' </summary>
Partial Module mRegistry
    Private ReadOnly strSettingsKey As String = "Software\" & Replace(GetType(mRegistry).Namespace, ".", "\")

    Private Function SettingsKeyPath(ByVal strSection As String) As String
        Return strSettingsKey & IIf(strSection = "", "", "\" & strSection)
    End Function

    ''' <summary>
    ''' The stored value, or strDefault when the value or its section doesn't exist.
    ''' </summary>
    Public Function ReadSettingFromRegistry(ByVal strSection As String, ByVal strKey As String, ByVal strDefault As String) As String
        Dim objValue As Object = Nothing
        Using objKey As RegistryKey = Registry.CurrentUser.OpenSubKey(SettingsKeyPath(strSection))
            If objKey IsNot Nothing Then objValue = objKey.GetValue(strKey)
        End Using
        If objValue Is Nothing Then Return strDefault
        Return CStr(objValue)
    End Function

    ''' <summary>
    ''' Stores the value as text, a Boolean as -1 or 0.
    ''' </summary>
    Public Sub WriteSettingToRegistry(ByVal strSection As String, ByVal strKey As String, ByVal varValue As Object)
        If TypeOf varValue Is Boolean Then varValue = CInt(varValue)
        WriteToRegistry(RegistryHive.CurrentUser, SettingsKeyPath(strSection), strKey, CStr(fNZ(varValue, VariantType.String)))
    End Sub
End Module
