''' <summary>
''' Returns the text of a named resource. Only "LANG", in any case, maps to My.Resources.DEO; any
''' other ID gives an empty string.
''' </summary>
Public Module mResources
	Public Function ExtractResourceTextContent(strRescID As String) As String
		Dim tempString$
10:		tempString = ""
20:		On Error GoTo ErrHandler
30:		Select Case UCase(strRescID)
			Case "LANG"
40:				tempString = My.Resources.DEO.ToString
50:		End Select
60:		ExtractResourceTextContent = tempString

		Exit Function

ErrHandler:
80:		Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mResources.ExtractResourceTextContent")
	End Function


End Module
