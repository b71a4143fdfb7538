Imports Microsoft.Win32  'Registry namespace used
Imports Microsoft.VisualBasic


''' <summary>
''' Each function maps RegistryHive to the matching Registry root with the same Select Case. A hive
''' not listed leaves the root as Nothing. WriteToRegistry then does nothing and returns True,
''' ReadFromRegistry and RegistryKeyExists fall into their handlers, and DeleteKey throws.
''' </summary>
Public Module mRegistry
	'===========================================================================================
	'Function used to write registry entry
	'===========================================================================================
	'
	' Parameters:
	' 1. Parent key hive
	' 2. Subkey Name
	' 3. Value name
	' 4. Value
	'
	' Possible values for the key hive are:
	' Microsoft.Win32.RegistryHive.ClassesRoot
	' Microsoft.Win32.RegistryHive.CurrentUser
	' Microsoft.Win32.RegistryHive.LocalMachine
	' Microsoft.Win32.RegistryHive.Users
	' Microsoft.Win32.RegistryHive.PerformanceData
	' Microsoft.Win32.RegistryHive.CurrentConfig
	'
	'Usage Example:  WriteToRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "WScript.Shell\AppTest", "Value", "My value written to Registry")
	Public Function WriteToRegistry(ParentKeyHive As Microsoft.Win32.RegistryHive, SubKeyName As String, ValueName As String, Value As Object) As Boolean
30:		Dim objParentKey As Microsoft.Win32.RegistryKey = Nothing
40:		Dim objSubKey As Microsoft.Win32.RegistryKey

50:		On Error GoTo ErrorLabel

60:		Select Case ParentKeyHive
			Case Microsoft.Win32.RegistryHive.ClassesRoot
70:				objParentKey = Microsoft.Win32.Registry.ClassesRoot
80:			Case Microsoft.Win32.RegistryHive.CurrentConfig
90:				objParentKey = Microsoft.Win32.Registry.CurrentConfig
100:			Case Microsoft.Win32.RegistryHive.CurrentUser
110:				objParentKey = Microsoft.Win32.Registry.CurrentUser
120:			Case Microsoft.Win32.RegistryHive.LocalMachine
130:				objParentKey = Microsoft.Win32.Registry.LocalMachine
140:			Case Microsoft.Win32.RegistryHive.PerformanceData
150:				objParentKey = Microsoft.Win32.Registry.PerformanceData
160:			Case Microsoft.Win32.RegistryHive.Users
170:				objParentKey = Microsoft.Win32.Registry.Users
180:		End Select

190:		If Not (objParentKey Is Nothing) Then

200:			objSubKey = objParentKey.OpenSubKey(SubKeyName, True) 'check for existence
210:			If (objSubKey Is Nothing) Then
220:				objSubKey = objParentKey.CreateSubKey(SubKeyName)
230:			End If
			'If value is DBNull, make it to an empty string
240:			On Error Resume Next
250:			If IsDBNull(Value) Then Value = ""
260:			objSubKey.SetValue(ValueName, Value)
270:			Err.Clear()
280:			objSubKey.Close()

290:		End If
300:		Return True

' Only failures while opening or creating the subkey reach here, for example missing write access
' to the hive. A SetValue failure is cleared above and the function still returns True. From here
' the result is False, because the return value is never set.
ErrorLabel:
330:	Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "WriteToRegistry")
	End Function

	'-----------------------------------------------------

	Public Function ReadFromRegistry(Hive As Microsoft.Win32.RegistryHive, _
									 Key As String, _
									 ValueName As String, _
					   Optional ByRef ErrInfo As String = "") _
									  As String

		'PURPOSE OF EXISTENCE: Useful for reading values saved or possible defaults from a saved Registry entry

		'PARAMETERS
		'   Hive: one of the legal Registry branches (CLASSES_ROOT, CURRENT_USER... etc)
		'   Key: the registry Key Path to read
		'   ValueName: the value within the Key (leaving it empty "" will default to (Unnamed) value)
		'   ErrInfo: optional message to pass back info when a value is NOT successfully read

10:		On Error GoTo Done

20:		Dim RegKey As Microsoft.Win32.RegistryKey = Nothing
30:		Dim objSubKey As Microsoft.Win32.RegistryKey = Nothing
40:		Dim sRetVal As String = ""

50:		Select Case Hive
			Case Microsoft.Win32.RegistryHive.ClassesRoot
60:				RegKey = Microsoft.Win32.Registry.ClassesRoot
70:			Case Microsoft.Win32.RegistryHive.CurrentConfig
80:				RegKey = Microsoft.Win32.Registry.CurrentConfig
90:			Case Microsoft.Win32.RegistryHive.CurrentUser
100:				RegKey = Microsoft.Win32.Registry.CurrentUser
110:			Case Microsoft.Win32.RegistryHive.LocalMachine
120:				RegKey = Microsoft.Win32.Registry.LocalMachine
130:			Case Microsoft.Win32.RegistryHive.PerformanceData
140:				RegKey = Microsoft.Win32.Registry.PerformanceData
150:			Case Microsoft.Win32.RegistryHive.Users
160:				RegKey = Microsoft.Win32.Registry.Users
170:		End Select

180:		objSubKey = RegKey.OpenSubKey(Key)

		'If OpenSubKey returns Nothing, then the key doesn't exist
190:		If Not objSubKey Is Nothing Then
200:			sRetVal = CStr(objSubKey.GetValue(ValueName))
			objSubKey.Close()
210:		End If

220:		Return sRetVal

' A missing key or value returns "" without reaching this handler, because CStr(Nothing) is "".
' ErrInfo is only filled here, and only when the caller passed it empty. After the handler the
' function returns Nothing, not "".
Done:
240:	If ErrInfo = "" And sRetVal = "" Then
			'if both the user didn't supply an ErrInfo to fill & the retval couldn't be filled
			'let's return a value for the ErrInfo variable as a kind of auxiliary return value
			'so the calling function can have an idea about what went wrong when things go wrong
			'depending on the specific user needs, this section can be customized accordingly
250:		ErrInfo = "No value found for requested registry key"
260:	End If
		If Not objSubKey Is Nothing Then objSubKey.Close()

270:	Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "ReadFromRegistry")
	End Function

	'-----------------------------------------------------

	Public Function RegistryKeyExists(Hive As Microsoft.Win32.RegistryHive, _
									  Key As String) _
									 As Boolean

		'PURPOSE: prior to attempting to do any operations on a Registry key @ an arbitrary branch
		' determine whether the key is already present or needs to be created

		'PARAMETERS:  Hive: one of the 6 legal Registry branches (HKEY_CLASSES_ROOT, HKEY_CURRENT_USER... etc.)
		'             Key:  the registry Key Path
		'RETURNS:     True if Key exists in its Registry Hive, False if not

10:		On Error GoTo Done

20:		Dim bRetVal As Boolean = False
30:		Dim TestKey As MIcrosoft.Win32.RegistryKey = Nothing
40:		Dim RegKey As Microsoft.Win32.RegistryKey = Nothing

60:		Select Case Hive
			Case Microsoft.Win32.RegistryHive.ClassesRoot
70:				RegKey = Microsoft.Win32.Registry.ClassesRoot
80:			Case Microsoft.Win32.RegistryHive.CurrentConfig
90:				RegKey = Microsoft.Win32.Registry.CurrentConfig
100:			Case Microsoft.Win32.RegistryHive.CurrentUser
110:				RegKey = Microsoft.Win32.Registry.CurrentUser
120:			Case Microsoft.Win32.RegistryHive.LocalMachine
130:				RegKey = Microsoft.Win32.Registry.LocalMachine
140:			Case Microsoft.Win32.RegistryHive.PerformanceData
150:				RegKey = Microsoft.Win32.Registry.PerformanceData
160:			Case Microsoft.Win32.RegistryHive.Users
170:				RegKey = Microsoft.Win32.Registry.Users
180:		End Select


190:		TestKey = RegKey.OpenSubKey(Key)

200:		If Not TestKey Is Nothing Then
210:			bRetVal = True
			TestKey.Close()
220:		Else
230:			bRetVal = False
240:		End If

250:		Return bRetVal

' Any error, such as an unlisted hive or denied access, makes the function return False.
Done:
270:	Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "RegistryKeyExists")
	End Function

	''' <summary>
	''' This function has no error handler, so exceptions from OpenSubKey or DeleteSubKey reach the
	''' caller. A key that does not exist returns False.
	''' </summary>
	Public Function DeleteKey(Hive As Microsoft.Win32.RegistryHive, Key As String) As Boolean

		Dim ParentKey As Microsoft.Win32.RegistryKey = Nothing
		Dim SubKey As Microsoft.Win32.RegistryKey = Nothing

		Select Case Hive
			Case Microsoft.Win32.RegistryHive.ClassesRoot
				ParentKey = Microsoft.Win32.Registry.ClassesRoot
			Case Microsoft.Win32.RegistryHive.CurrentConfig
				ParentKey = Microsoft.Win32.Registry.CurrentConfig
			Case Microsoft.Win32.RegistryHive.CurrentUser
				ParentKey = Microsoft.Win32.Registry.CurrentUser
			Case Microsoft.Win32.RegistryHive.LocalMachine
				ParentKey = Microsoft.Win32.Registry.LocalMachine
			Case Microsoft.Win32.RegistryHive.PerformanceData
				ParentKey = Microsoft.Win32.Registry.PerformanceData
			Case Microsoft.Win32.RegistryHive.Users
				ParentKey = Microsoft.Win32.Registry.Users
		End Select

		SubKey = ParentKey.OpenSubKey(Key)

		If Not (SubKey Is Nothing) Then

			SubKey.Close()
			' DeleteSubKey throws when the key still has subkeys, and nothing here catches it.
			ParentKey.DeleteSubKey(Key)

			' Opening the key again confirms the deletion instead of trusting the call.
			SubKey = ParentKey.OpenSubKey(Key)
			If Not SubKey Is Nothing Then
				SubKey.Close()
				Return False  'didn't get deleted
			Else
				Return True  'successive attempt to find the key should turn up empty
			End If

		End If


	End Function

	''' <summary>
	''' A value holding passwords, as the settings store it: encrypted for the current user (DPAPI), in Base64.
	''' </summary>
	Public Function ProtectSetting(ByVal strValue As String) As String
		Return Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(strValue & ""), Nothing, DataProtectionScope.CurrentUser))
	End Function

	''' <summary>
	''' The value that ProtectSetting stored; a value it did not store (plain text saved by an earlier
	''' version, or none) is returned as it is.
	''' </summary>
	Public Function UnprotectSetting(ByVal strValue As String) As String
		Try
			Return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(strValue), Nothing, DataProtectionScope.CurrentUser))
		Catch
			Return strValue
		End Try
	End Function

End Module
