' Drives PowerPoint through late-bound COM to turn a presentation file into a PDF. One application
' instance is kept in objPowerPointApp and reused. PowerPointAppToPdf replaces that instance when
' setting Visible on it raises. Otherwise the instance comes from GetPowerPointObject or, failing
' that, from a CLSID. Each conversion opens the source, exports it (falling back to SaveAs),
' closes and releases the presentation, and then deletes the source's temp folder while PowerPoint
' stays open.
Imports System.IO
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Public Module mPowerPointAutomation
    ''' <summary>
    ''' Shared across calls so one PowerPoint serves many conversions. ShutdownPowerPoint sets it to
    ''' Nothing, and so does a failed Visible set, so the next conversion starts a new instance.
    ''' </summary>
    Public objPowerPointApp As Object = Nothing


    ''' <summary>
    ''' Every error is ignored, so a PowerPoint that is already gone still ends with the shared
    ''' field cleared.
    ''' </summary>
    Public Sub ShutdownPowerPoint()
10:     On Error Resume Next
20:     If Not objPowerPointApp Is Nothing Then
30:         objPowerPointApp.Quit()
40:         mOutlookCode.ReleaseCOM(objPowerPointApp, True)
50:         objPowerPointApp = Nothing
60:     End If

70:     Err.Clear()
    End Sub

	''' <summary>
	''' Tries each ProgID below in order and returns the first instance that CreateObject yields, or
	''' Nothing when all six fail. Each failure is cleared before the next try.
	''' </summary>
	Public Function GetPowerPointObject() As Object
10:		Dim objApp As Object

		Const con_office_17 = "PowerPoint.Application.17"
		Const con_office_16 = "PowerPoint.Application.16"
		Const con_office_15 = "PowerPoint.Application.15" 'office 2013
		Const con_office_14 = "PowerPoint.Application.14" 'office 2010
		Const con_office_12 = "PowerPoint.Application.12" 'office 2007
		Const con_office_generic = "PowerPoint.Application"


20:		On Error Resume Next
30:		objApp = CreateObject(con_office_17)
40:		Err.Clear()


50:		If objApp Is Nothing Then
60:			On Error Resume Next
70:			objApp = CreateObject(con_office_16)
80:			Err.Clear()

90:			If objApp Is Nothing Then
100:				On Error Resume Next
110:				objApp = CreateObject(con_office_15)
120:				Err.Clear()

130:				If objApp Is Nothing Then
140:					On Error Resume Next
150:					objApp = CreateObject(con_office_14)
160:					Err.Clear()

170:					If objApp Is Nothing Then
180:						On Error Resume Next
190:						objApp = CreateObject(con_office_12)
200:						Err.Clear()


210:						If objApp Is Nothing Then
220:							On Error Resume Next
230:							objApp = CreateObject(con_office_generic)
240:							Err.Clear()
250:						End If

260:					End If

270:				End If


280:			End If


290:		End If

300:		Return objApp
	End Function

	'-----
	Public Function PowerPointAppToPdf(strExcelDocPath As String, strOutputFile As String) As String
10:		Dim objPPTApp As Object = Nothing
20:		Dim objPowerPointDocumentPowerPoint As Object = Nothing
30:		Dim objPPTPresentation As Object = Nothing
40:		Dim sVersion As String

		' Second argument of ExportAsFixedFormat; the SaveAs fallback passes its own format code
		' 32 instead.
		Const c_Format_Pdf = 2
		Const c_Print_Optimize_For_Print = 1
		Const c_Print_Optimize_For_Screen = 2
		Const c_Rang_All = 0

50:		Dim iVersion As Integer
60:		Dim strOutputFileFinal As String
70:		strOutputFileFinal = strOutputFile

80:		If Not objPowerPointApp Is Nothing Then
90:			On Error Resume Next
			'PURPOSE: when CLOSED manually by User excel throws FALSE Positive (Random Error)
			'SOLUTION: Release Instanced Creation on this Condition
100:			objPowerPointApp.Visible = False
110:			If Err.Number <> 0 Then
120:				objPowerPointApp = Nothing
130:				Err.Clear()
140:			End If
150:		End If

160:		On Error Resume Next
170:		If objPowerPointApp Is Nothing Then
180:			objPowerPointApp = GetPowerPointObject()
190:		End If
200:		If objPowerPointApp Is Nothing Then 'alternative trial if not already exists
210:			On Error Resume Next
220:			objPowerPointApp = System.Activator.CreateInstance(Marshal.GetTypeFromCLSID(New Guid("91493441-5A91-11CF-8700-00AA0060263B")))
230:			If objPowerPointApp Is Nothing Then
				'Another Cleanup as this is a known bug of Word Application
250:				DeleteFileIOWithoutConfirmation(strExcelDocPath)
260:				Err.Clear()
270:				Return PowerPointAppToPdf
280:			End If
290:		End If

310:		On Error GoTo ErrHandler


320:		sVersion = objPowerPointApp.version

330:		iVersion = Mid(sVersion, 1, InStr(sVersion, ".") - 1)

340:		If My.Computer.FileSystem.FileExists(strExcelDocPath) Then
350:			On Error Resume Next
360:			objPPTPresentation = objPowerPointApp.Presentations
370:			If Not objPPTPresentation Is Nothing Then
380:				objPowerPointDocumentPowerPoint = objPPTPresentation.Open(strExcelDocPath, , , 0)
390:			End If

400:			Err.Clear()

480:			If Not objPowerPointDocumentPowerPoint Is Nothing Then
490:				strOutputFileFinal = GetTruncatedFullFilePath(strOutputFileFinal)
500:				strOutputFileFinal = GetFileNamePathAfterOverwritePolicy(strOutputFileFinal)
' Retry point for error 9105 when no file appears: the output becomes the output folder plus the
' first 8 characters of fncGetFileName(strOutputFile), so a 12-character name keeps 8. The retry
' runs only while that path differs from strOutputFileFinal, so a second 9105 on the same path
' stops the loop. Other errors that leave no file go to ErrHandler.
RetExportAsFixedFormat:
510:				On Error Resume Next
520:				objPowerPointDocumentPowerPoint.ExportAsFixedFormat(strOutputFileFinal, c_Format_Pdf, c_Print_Optimize_For_Print, 1, 2, 1, 0, Nothing, 1, "", False, True, True, True, CBool(objGlobalSettings.intPdfConformanceLevel))
530:				If Err.Number <> 0 Then
540:					On Error Resume Next
550:					objPowerPointDocumentPowerPoint.SaveAs(strOutputFileFinal, 32)
560:				End If
570:				If My.Computer.FileSystem.FileExists(strOutputFileFinal) Then Err.Clear()

580:				If Not My.Computer.FileSystem.FileExists(strOutputFileFinal) Then
590:					If Err.Number = 9105 Then
						'Create truncated path so ensure the file spawns
690:						Err.Clear()
700:						Dim strDirOnlyX As String
710:						Dim strPureNameOnlyX As String
720:						strDirOnlyX = fncGetFolderPath(strOutputFile)
730:						strPureNameOnlyX = fncGetFileName(strOutputFile)
740:						If Len(strPureNameOnlyX) > 8 Then
750:							strPureNameOnlyX = Left(strPureNameOnlyX, 8)
760:						End If
770:						If strPureNameOnlyX <> "" And fncClearEndSlash(strDirOnlyX) + "\" + strPureNameOnlyX <> strOutputFileFinal Then
780:							strOutputFileFinal = fncClearEndSlash(strDirOnlyX) + "\" + strPureNameOnlyX
790:							GoTo RetExportAsFixedFormat
800:						End If
810:					ElseIf Err.Number <> 0 Then
820:						If Not My.Computer.FileSystem.FileExists(strOutputFileFinal) Then
830:							GoTo ErrHandler
840:						End If
850:						Err.Clear()
860:					End If
870:					Err.Clear()
880:				End If

890:				Err.Clear()

900:				On Error Resume Next
910:				objPowerPointDocumentPowerPoint.Close()
920:				ReleaseCOM(objPowerPointDocumentPowerPoint, True)
930:				objPowerPointDocumentPowerPoint = Nothing
940:				ReleaseCOM(objPPTPresentation, True)

950:			End If
		Else
			' The source file is missing: returns Nothing and skips the temp-folder cleanup below.
			Exit Function
		End If

' Reached by falling through and by Resume from ErrHandler. Returns strOutputFileFinal whether or
' not a PDF was written, and the unchanged strOutputFile when the presentation did not open.
EndPowerPointAppToPdf:
960:	On Error Resume Next
990:	subDeleteTempFilesFolder(strExcelDocPath)
1000:	Return strOutputFileFinal

' Logs the failing line label from Erl, then resumes at the cleanup. A version string without a
' dot makes the Mid length -1 and lands here, while "16.0" gives iVersion 16.
ErrHandler:
1030:	Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "MSOffice.PowerPointAppToPdf")
1040:	Err.Clear()
1050:	Resume EndPowerPointAppToPdf
	End Function


End Module
