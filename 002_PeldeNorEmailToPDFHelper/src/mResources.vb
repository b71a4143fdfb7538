''' <summary>
''' Returns a resource's text by a case-insensitive ID, where only "LANG" matches; any other ID, or
''' an error passed to subGlobalErrorHandler, gives an empty string.
''' </summary>
Public Module mResources
    Public Function ExtractResourceTextContent(strRescID As String) As String
        Dim strTrunk As String = ""

        On Error GoTo ProcErr

        'Lang resources
        Select Case UCase(strRescID)
            Case "LANG"
                strTrunk = My.Resources.LANG.DEO.ToString
        End Select

ProcExit:
        Return strTrunk
        Exit Function

ProcErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mResources.ExtractResourceTextContent")
        Resume ProcExit

    End Function
End Module
