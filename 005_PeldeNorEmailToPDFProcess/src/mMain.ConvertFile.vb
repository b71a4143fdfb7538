Option Strict Off
Option Explicit On

Imports System.IO
Imports PeldeNor.EmailToPDFProcess.mProcessSettings
Imports PeldeNor.EmailToPDFProcess.mProcessUserForm
Imports PeldeNor.EmailToPDFHelper
Imports PeldeNor.EmailToPDFHelper.mFileHandling
Imports System.Diagnostics
Imports [Select].Pdf


Partial Module mMain

	Public Function ConvertToPdf(ByVal objFile As FileInfo, Optional ByVal strTargetFolder As String = "") As String
		On Error GoTo ProcError

		Dim strOutputFile As String = ""
		Dim strDestinationFolder As String = ""

		If IsSupportedSourceFileFormat(objFile.Name) Then
			If IsWordUnfriendlyFileFormat(objFile.Name) Then
			Else
				strDestinationFolder = strTargetFolder
				If strTargetFolder = "" Then
					strDestinationFolder = fncClearEndSlash(GetWindowsTempEpoSubFolder) & "\"
					strDestinationFolder = GetTruncatedFullFolderPath(strDestinationFolder, 0)
					If My.Computer.FileSystem.DirectoryExists(strDestinationFolder) = False Then
						On Error Resume Next
						My.Computer.FileSystem.CreateDirectory(strDestinationFolder)
						' After the Resume Next above, errors for the rest of this function are
						' skipped instead of reaching ProcError. A failed folder creation returns
						' Nothing and skips the password step.
						If Err.Number <> 0 Then
							Err.Clear()
							Exit Function
						End If
					End If
				End If

				' For example, an attachment named report.xlsx gives the destination folder plus
				' "\report.pdf".
				strOutputFile = fncClearEndSlash(strDestinationFolder) & "\" & GetFileNameWithoutExtension(objFile.Name)
				strOutputFile = strOutputFile & ".pdf"

				If IsExcelDocs(objFile.Name) Then
					strOutputFile = fncConvertExcelDocumentsToPDF(objFile.FullName, strOutputFile, typExportToFile.wdFormatPDF, True)
				ElseIf IsPowerPointDocs(objFile.Name) Then
					strOutputFile = fncConvertPowerPointDocumentsToPDF(objFile.FullName, strOutputFile, typExportToFile.wdFormatPDF, True)
				ElseIf IsImageDocs(objFile.Name) Then
					strOutputFile = fncConvertImageToPDF(objFile.Name, objFile.FullName, strOutputFile, False)
				Else
					If objGlobalSettings.intIgnoreStylesInHTMLAttachment Then
						If IsHTMLDocs(objFile.Name) Then
							'Replace all <Style> tags with <!-- <Style> so that Word does not add residue black box outline around tables
							Dim strFileContent As String
							' Resume Next stays in force after Err.Clear, so errors in the
							' conversion and password steps below are skipped rather than reported
							' through ProcError.
							On Error Resume Next
							strFileContent = My.Computer.FileSystem.ReadAllText(objFile.FullName)
							strFileContent = HideStyleBlocks(strFileContent)
							' This rewrites the attachment file in place before it is converted.
							My.Computer.FileSystem.WriteAllText(objFile.FullName, strFileContent, False)
							Err.Clear()
						End If
					End If
					strOutputFile = fncConvertRTF2WordDocuments(objFile.FullName, strOutputFile, typExportToFile.wdFormatPDF, False, True, 0, 0, False)
				End If
			End If

		End If


		' This runs for every file, including unsupported or Word-unfriendly ones, whose output
		' path is still empty. Page numbers and the footer go in before protection, and the path
		' from the password step is what gets returned.
		If intChosenPDFExportFile = mGlobal.enPDFExportMode.peSinglePasswordProtectedOutlookEmailPDF Then
			AddPageNumberAndFooterCaption(strOutputFile, False, "")
			strOutputFile = ProcessPasswordAction(strOutputFile, False, "")
		End If

		Return strOutputFile

		Exit Function
ProcError:
		' The error is logged and Nothing is returned.
		subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "DocumentProcess.ConvertToPdf")
		Exit Function
	End Function

	''' <summary>
	''' Wraps each style block of the HTML, in any letter case and with or without attributes, in an
	''' HTML comment so the converter ignores it; comment markers inside it are dropped so the wrap
	''' stays matched.
	''' </summary>
	Private Function HideStyleBlocks(ByVal strHtml As String) As String
		Return Text.RegularExpressions.Regex.Replace(strHtml, "(<style\b[^>]*>)([\s\S]*?)(</style\s*>)", Function(m As Text.RegularExpressions.Match) "<!-- " & m.Groups(1).Value & m.Groups(2).Value.Replace("<!--", "").Replace("-->", "") & m.Groups(3).Value & " -->", Text.RegularExpressions.RegexOptions.IgnoreCase)
	End Function

	Public Function fncConvertImageToPDF(ByVal imageName As String, ByVal strImagePath As String, ByVal strOutputFile As String, ByVal blnAdvancedMode As Boolean) As String
		' Check if GDI plus support the image format to convert to PDF
		' BMP, EXIF, GIF, ICO, JPEG, PNG, TIFF, WMF
		On Error GoTo ProcError

		' Without settings, this returns Nothing and nothing is converted.
		If objGlobalSettings Is Nothing Then
			Exit Function
		End If

		Dim strFilePath As String = ""
		Dim bestFitWidth As Integer
		Dim bestFitHeight As Integer
		Dim intPaperSelect As Integer
		Dim intAlignmentSelect As Integer
		''15:49, 08/04/2019.
		Dim imageToPngPath As String

		strFilePath = ""

		If blnAdvancedMode = False Then
			intPaperSelect = objGlobalSettings.intPaperSize
			intAlignmentSelect = objGlobalSettings.intPaperOrientation
		Else
			intPaperSelect = objGlobalSettings.intPaperSizeAdvanced
			intAlignmentSelect = objGlobalSettings.intPaperOrientationAdvanced
		End If

		' The overwrite policy may change the output path, so the converters use the returned
		' name.
		strOutputFile = GetFileNamePathAfterOverwritePolicy(strOutputFile)

		' TIFF goes first so multipage files keep every page; its result is returned even if no
		' file was written.
		If IsTiffFile(strImagePath) Then

			Dim objImageManipulation As New PdfManipulation2
			strOutputFile = objImageManipulation.ConvertMultipageTifftoPdf(strImagePath, strOutputFile, objGlobalSettings.intUseImageOriginalSize, intPaperSelect, intAlignmentSelect)
			objImageManipulation = Nothing

			Return strOutputFile

		ElseIf IsGDIPlusSupportedImageFormat(strImagePath) Then
			Dim objImageManipulation1 As New PdfManipulation2
			strOutputFile = objImageManipulation1.ImageToPDF(strImagePath, strOutputFile, imageName, objGlobalSettings.intUseImageOriginalSize, intPaperSelect, intAlignmentSelect)
			objImageManipulation1 = Nothing

			' If the GDI+ conversion left no file, fall through to the PNG and HTML route below.
			If My.Computer.FileSystem.FileExists(strOutputFile) = False Then
				'Besfit his not export any HTML to print on the pages
			Else
				Return strOutputFile
			End If
		End If

		''15:49, 08/04/2019.
		imageToPngPath = mBestFitImage.ProcessImageToPNG(strImagePath, bestFitWidth, bestFitHeight, objGlobalSettings.intUseImageOriginalSize, intPaperSelect)
		' Both sizes start at zero, and a zero width makes the HTML show the image at full size.
		' An empty PNG path returns an empty string.
		If imageToPngPath <> "" Then
			strFilePath = SaveImageToHTMLFile(imageName, imageToPngPath, bestFitWidth, bestFitHeight, strOutputFile, blnAdvancedMode)
		End If

		Return strFilePath

		Exit Function

ProcError:
		subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.fncConvertImageToPDF")
		Err.Clear()
		Exit Function

	End Function

	Public Function SaveImageToHTMLFile(ByVal imageName As String, ByVal strImagePath As String, ByVal bestFitWidth As Integer, ByVal bestFitHeight As Integer, ByVal strOutputFile As String, ByVal blnAdvancedMode As Boolean) As String
		On Error GoTo ProcError

		Dim objHTMLFile As FileInfo
		Dim strOutputPDFPath As String = ""
		' A random name keeps parallel conversions from sharing one temporary HTML file.
		Dim strOutputHTMLPath As String = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".htm"
		Dim strFileContent As String

		' Create HTML file to work with the file conversion process
		strFileContent = "<html>"
		strFileContent = strFileContent & vbNewLine & "<head>"
		strFileContent = strFileContent & vbNewLine & "<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1252"">"
		strFileContent = strFileContent & vbNewLine & "<title>Image</title>"
		strFileContent = strFileContent & vbNewLine & "</head>"
		strFileContent = strFileContent & vbNewLine & "<body>"
		strFileContent = strFileContent & vbNewLine & "<p>"
		' Only the width is checked; the height is written alongside it.
		If bestFitWidth = 0 Then
			'Image to be printed at full size
			strFileContent = strFileContent & vbNewLine & "<img border=""0"" src=""" & strImagePath & """>"
		Else
			'Image to be pritned to fit on page
			strFileContent = strFileContent & vbNewLine & "<img border=""0"" src=""" & strImagePath & """" & " width=""" & bestFitWidth & """" & " height=""" & bestFitHeight & """>"
		End If
		strFileContent = strFileContent & vbNewLine & "</p>"
		strFileContent = strFileContent & vbNewLine & "</body>"
		strFileContent = strFileContent & vbNewLine & "</html>"

		' Insert content to the html file, save changes
		My.Computer.FileSystem.WriteAllText(strOutputHTMLPath, strFileContent, False)

		' Send html file to the file conversion process
		If strOutputHTMLPath <> "" Then
			If My.Computer.FileSystem.FileExists(strOutputHTMLPath) Then
				'2016.02.14 set paper size explicit definition on parameters set.
				'   To address print issue for file with landscape movement type on it.
				strOutputPDFPath = fncConvertRTF2WordDocuments(strOutputHTMLPath, strOutputFile, typExportToFile.wdFormatPDF, False, False, bestFitWidth, bestFitHeight, blnAdvancedMode)
			End If
		End If

		' Delete HTML file and clear our html file
		On Error Resume Next
		My.Computer.FileSystem.DeleteFile(strOutputHTMLPath)
		' This deletes the image passed in as well as the temporary HTML, so callers must pass a
		' disposable copy, never the source attachment. If writing the HTML fails, ProcError is
		' reached first and neither file is deleted.
		My.Computer.FileSystem.DeleteFile(strImagePath)
		Err.Clear()

		Return strOutputPDFPath

		Exit Function

ProcError:
		subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.SaveImageToHTMLFile")
		Err.Clear()
		Exit Function
	End Function

	''7:20, 04/12/2019.
	''7:40, 10/01/2020.


End Module
