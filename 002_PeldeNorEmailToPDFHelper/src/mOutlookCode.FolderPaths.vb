''' <summary>
''' Outlook's folders by their paths ("\\Mailbox\Inbox\Sub") and the folder picker, for the
''' monitored folders of the add-in.
''' </summary>
Partial Public Module mOutlookCode

    ''' <summary>
    ''' The folder at strFolderPath in the session's stores, Nothing when there is none (reported
    ''' when blnShowErrors).
    ''' </summary>
    Public Function funcFolderFromPath(ByVal strFolderPath As String, ByVal blnShowErrors As Boolean) As Microsoft.Office.Interop.Outlook.MAPIFolder
        On Error GoTo L0
        Dim objFolders As Object = ounCurrNameSpace.Folders
        Dim objFolder As Object = Nothing
        For Each strName As String In Split(Mid(strFolderPath, 3), "\")
            objFolder = objFolders(strName)
            objFolders = objFolder.Folders
        Next
        Return objFolder
L0:
        If blnShowErrors Then PopupMessage("The Outlook folder '" & strFolderPath & "' could not be found.")
        Return Nothing
    End Function

    ''' <summary>
    ''' The path of objFolder from its store down, as funcFolderFromPath reads it.
    ''' </summary>
    Public Function funcGetFullFolderPath(ByVal objFolder As Object, ByVal objNameSpace As Object) As String
        On Error GoTo L0
        Dim strPath As String = ""
        Do While TypeOf objFolder Is Microsoft.Office.Interop.Outlook.MAPIFolder
            strPath = "\" & objFolder.Name & strPath
            objFolder = objFolder.Parent
        Loop
        Return "\" & strPath
L0:
        Return ""
    End Function

    ''' <summary>
    ''' Outlook's folder picker; Nothing when cancelled.
    ''' </summary>
    Public Function funcPickOutlookFolder(ByVal objOwner As Form) As Microsoft.Office.Interop.Outlook.MAPIFolder
        On Error GoTo L0
        If ounCurrNameSpace Is Nothing Then subGetOutlook()
        Return ounCurrNameSpace.PickFolder()
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mOutlookCode.funcPickOutlookFolder")
        Return Nothing
    End Function
End Module
