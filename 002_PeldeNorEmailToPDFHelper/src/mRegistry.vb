Imports Microsoft.Win32

Public Module mRegistry

    ''' <summary>
    ''' Writes a registry key
    ''' </summary>
    ''' <param name="ParentKeyHive">Parent key hive, the parent key hive you would like added key added to</param>
    ''' <param name="SubKeyname">Sub-key name, the name of the key you would like to add</param>
    ''' <param name="ValueName">Value name, the name of the value you would like added</param>
    ''' <param name="Value">Value, the value you would like added</param>
    ''' <returns></returns>
    Public Function WriteToRegistry(ParentKeyHive As RegistryHive, SubKeyName As String, ValueName As String, Value As Object) As Boolean
        ' Returns True even when the hive matches no case and nothing is written. An error before
        ' the value is set returns False.
        Dim smusHandle As RegistryKey = Nothing
        Dim smusNewKey As RegistryKey = Nothing

        On Error GoTo ProcErr

        Select Case ParentKeyHive
            Case RegistryHive.ClassesRoot
                smusHandle = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                smusHandle = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                smusHandle = Registry.CurrentUser
            Case RegistryHive.LocalMachine
                smusHandle = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                smusHandle = Registry.PerformanceData
            Case RegistryHive.Users
                smusHandle = Registry.Users
        End Select

        ' The key is opened for writing and is created if it is missing, so the caller need not
        ' create it first.
        If smusHandle Is Nothing = False Then
            smusNewKey = smusHandle.OpenSubKey(SubKeyName, True)
            If smusNewKey Is Nothing Then
                smusNewKey = smusHandle.CreateSubKey(SubKeyName)
            End If

            ' From here a failed SetValue is cleared and the function still returns True, so
            ' callers cannot use the result to tell whether the value was stored.
            On Error Resume Next

            ' DBNull is stored as an empty string.
            If IsDBNull(Value) Then Value = ""
            smusNewKey.SetValue(ValueName, Value)
            Err.Clear()
            smusNewKey.Close()

        End If

        Return True

ProcExit:
        Exit Function

ProcErr:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "WriteToRegistry")
        Resume ProcExit

    End Function

    ''' <summary>
    ''' Retrieves a registry key
    ''' </summary>
    ''' <param name="Hive">(Enum) The parent hive of the key</param>
    ''' <param name="Key">Key name, the name of the key you want the value from</param>
    ''' <param name="ValueName">Value name, the name of the value you want from the key</param>
    ''' <param name="ErrInfo">Error information, returns an error from the function</param>
    ''' <returns></returns>
    Public Function ReadFromRegistry(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String, Optional ByRef ErrInfo As String = "") As String
        ' On any error the function returns Nothing and reports through subGlobalErrorHandler.
        On Error GoTo ProcErr

        Dim smusHandle As RegistryKey = Nothing
        Dim smusRegKey As RegistryKey = Nothing
        Dim strValue As String = ""

        Select Case Hive
            Case RegistryHive.ClassesRoot
                smusHandle = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                smusHandle = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                smusHandle = Registry.CurrentUser
            Case RegistryHive.LocalMachine
                smusHandle = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                smusHandle = Registry.PerformanceData
            Case RegistryHive.Users
                smusHandle = Registry.Users
        End Select
        ' A hive that matches no case leaves smusHandle as Nothing, so this call raises an error
        ' and goes to ProcErr.
        smusRegKey = smusHandle.OpenSubKey(Key)

        If smusRegKey Is Nothing = False Then
            ' GetValue gives Nothing for a missing value, so a missing value comes back as
            ' Nothing, not "". Non-string data is converted to text.
            strValue = smusRegKey.GetValue(ValueName)
            smusRegKey.Close()
        End If
        Return strValue

ProcExit:
        Exit Function

ProcErr:
        ' ErrInfo is only filled on the error path, and an existing message is kept.
        If ErrInfo = "" And strValue = "" Then
            ErrInfo = "No value found for requested registry key"
        End If
        If smusRegKey IsNot Nothing Then smusRegKey.Close()
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "ReadFromRegistry")
        Resume ProcExit
    End Function

    ''' <summary>
    ''' Determines if a sub-key exists
    ''' </summary>
    ''' <param name="Hive">(Enum) The parent hive of the key to check</param>
    ''' <param name="Key">Key name, the sub-key name you want to check</param>
    ''' <returns></returns>
    Public Function KeyExists(ByVal Hive As RegistryHive, ByVal Key As String) As Boolean
        Dim smusHandle As RegistryKey = Nothing
        Dim smusRegKey As RegistryKey = Nothing

        Select Case Hive
            Case RegistryHive.ClassesRoot
                smusHandle = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                smusHandle = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                smusHandle = Registry.CurrentUser
            Case RegistryHive.LocalMachine
                smusHandle = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                smusHandle = Registry.PerformanceData
            Case RegistryHive.Users
                smusHandle = Registry.Users
        End Select
        ' There is no error handler here, so a failure to open the key goes to the caller.
        smusRegKey = smusHandle.OpenSubKey(Key)

        If smusRegKey Is Nothing = False Then
            smusRegKey.Close()
            Return True
        Else
            Return False
        End If
    End Function

    Public Function DeleteKey(ByVal Hive As RegistryHive, ByVal Key As String) As Boolean
        ' Stays False when the key does not exist, so False means either "not found" or "still
        ' present after delete".
        Dim bOK As Boolean
        Dim smusHandle As RegistryKey = Nothing
        Dim smusRegKey As RegistryKey = Nothing

        Select Case Hive
            Case RegistryHive.ClassesRoot
                smusHandle = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                smusHandle = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                smusHandle = Registry.CurrentUser
            Case RegistryHive.LocalMachine
                smusHandle = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                smusHandle = Registry.PerformanceData
            Case RegistryHive.Users
                smusHandle = Registry.Users
        End Select
        smusRegKey = smusHandle.OpenSubKey(Key)

        If smusRegKey Is Nothing = False Then
            ' DeleteSubKey fails if the key has child keys. Success is confirmed by reopening the
            ' key.
            smusRegKey.Close()
            smusHandle.DeleteSubKey(Key)
            smusRegKey = smusHandle.OpenSubKey(Key)
            If smusRegKey Is Nothing = False Then
                smusRegKey.Close()
                bOK = False
            Else
                bOK = True
            End If
        End If

        Return bOK
    End Function
End Module
