''' <summary>
''' General helpers of the PDF and email tools.
''' </summary>
Partial Public Module mFunctions

    ''' <summary>
    ''' The version of the running program, as "major.minor.build.revision".
    ''' </summary>
    Public Function fncAppVersion() As String
        Dim objAssembly As Reflection.Assembly = If(Reflection.Assembly.GetEntryAssembly(), GetType(mFunctions).Assembly)
        Return objAssembly.GetName().Version.ToString
    End Function

    Public Function IsProcessAppRunning(ByVal strProcessName As String) As Boolean
        Return Process.GetProcessesByName(strProcessName).Length > 0
    End Function

    Public Sub KillAllProcesses(ByVal strProcessName As String)
        For Each objProcess As Process In Process.GetProcessesByName(strProcessName)
            Try
                objProcess.Kill()
            Catch ex As InvalidOperationException
            End Try
        Next
    End Sub

    Public Sub PopupMessage(ByVal strMessage As String, Optional ByVal strTitle As String = "")
        MsgBox(strMessage, MsgBoxStyle.Information, If(strTitle = "", TOOLBARNAME, strTitle))
    End Sub

    ''' <summary>
    ''' Reads a date written in this computer's culture or in the invariant one; Nothing when it is
    ''' neither.
    ''' </summary>
    Public Function GetCulturedDate(ByVal varValue As Object) As Date
        Dim dteResult As Date
        If Date.TryParse(CStr(varValue), CultureInfo.CurrentCulture, DateTimeStyles.None, dteResult) OrElse
           Date.TryParse(CStr(varValue), CultureInfo.InvariantCulture, DateTimeStyles.None, dteResult) Then Return dteResult
        Return Nothing
    End Function
End Module
