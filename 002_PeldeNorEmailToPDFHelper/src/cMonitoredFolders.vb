''' <summary>
''' One Outlook folder (or mailbox) whose new items are saved as documents: where, in which format
''' (intPDFType), under which name parts and separators, and with which overwrite policy.
''' </summary>
Public Class cMonitoredFolder
    Public strFolderPath As String = ""
    Public strDestinationFolder As String = ""
    Public intPDFType As Integer
    Public intOverwritePdfOutput As Integer = 1
    Public blnMailbox As Boolean
    Public strName1 As String = ""
    Public strName2 As String = ""
    Public strName3 As String = ""
    Public strName4 As String = ""
    Public strName5 As String = ""
    Public strSeparator As String = ""
    Public strSeparator2 As String = ""
    Public strSeparator3 As String = ""
    Public strSeparator4 As String = ""
End Class

''' <summary>
''' The monitored folders keyed by strFolderPath, stored as one string: the fields of a folder
''' joined by "|" in the order of cMonitoredFolder, folders joined by "&gt;".
''' </summary>
Public Class cMonitoredFolders
    Public dicList As New Dictionary(Of String, cMonitoredFolder)

    Public Function ToStringValues() As String
        Dim lstFolders As New List(Of String)
        For Each objFolder As cMonitoredFolder In dicList.Values
            With objFolder
                lstFolders.Add(Join(New String() { .strFolderPath, .strDestinationFolder, .intPDFType, .intOverwritePdfOutput, CInt(.blnMailbox),
                    .strName1, .strName2, .strName3, .strName4, .strName5, .strSeparator, .strSeparator2, .strSeparator3, .strSeparator4}, "|"))
            End With
        Next
        Return Join(lstFolders.ToArray, ">")
    End Function

    ''' <summary>
    ''' Replaces the list; a record with fewer than fourteen fields ends parsing.
    ''' </summary>
    Public Sub FromString(ByVal strValues As String)
        On Error GoTo L0
        dicList = New Dictionary(Of String, cMonitoredFolder)
        If fNZ(strValues, VariantType.Char) = "" Then Exit Sub
        For Each strItem As String In Split(strValues, ">")
            Dim arrFields() As String = Split(strItem, "|")
            Dim objFolder As New cMonitoredFolder
            With objFolder
                .strFolderPath = arrFields(0)
                .strDestinationFolder = arrFields(1)
                .intPDFType = fNZ(arrFields(2), vbInteger)
                .intOverwritePdfOutput = fNZ(arrFields(3), vbInteger)
                .blnMailbox = fNZ(arrFields(4), vbBoolean)
                .strName1 = arrFields(5)
                .strName2 = arrFields(6)
                .strName3 = arrFields(7)
                .strName4 = arrFields(8)
                .strName5 = arrFields(9)
                .strSeparator = arrFields(10)
                .strSeparator2 = arrFields(11)
                .strSeparator3 = arrFields(12)
                .strSeparator4 = arrFields(13)
                If .strFolderPath <> "" AndAlso Not dicList.ContainsKey(.strFolderPath) Then dicList.Add(.strFolderPath, objFolder)
            End With
        Next
        Exit Sub
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cMonitoredFolders.FromString")
    End Sub
End Class
