' Drives Word and Outlook through late-bound COM to turn saved mail bodies into PDF and other Word
' formats, and writes a mail's attachments to disk so they can be merged or embedded later.
' fncConvertRTF2WordDocuments opens an HTML or Word file in the shared Word instance held in
' objWordApplication. It shrinks oversized inline pictures through ReformatInlineShapes, sets each
' section's page size and exports the result. ReplaceinlineImageCIDToFilePath produces the .htm
' file that conversion opens, through either Outlook or the RDO session. The
' subSaveAttachmentsToFolder variants save attachments into a folder and pass each saved file to
' ExtractFilesFromMsgEmlZipAttachment, which unpacks .msg, .eml and .zip files recursively and
' returns newline-separated lists of the paths it produced. Settings are read from
' mGlobal.objGlobalSettings, and COM objects fetched in loops are released with
' mOutlookCode.ReleaseCOM as each step finishes.
Option Explicit On

Imports System.IO
Imports System.IO.Compression


Partial Public Module mWordAutomation

#Region "Declarations"


    ''' <summary>
    ''' Values are Word's numeric save-format codes and are passed unchanged to ExportAsFixedFormat
    ''' and SaveAs, so they must keep Word's numbering. PDF, ConversionToDocX and
    ''' ConvertToSelectedFormat are aliases with the same value as wdFormatPDF. Any Select Case on
    ''' this type therefore sends all three into the wdFormatPDF branch, and each of them gets the
    ''' .pdf or .pdf.tmp extension.
    ''' </summary>
    Public Enum typExportToFile
        wdFormatDocument = 0
        wdFormatFilteredHTML = 10
        wdFormatPDF = 17
        wdFormatMHT = 9
        wdFormatXPS = 18
        wdFormatRTF = 6
        wdFormatDocumentDefault = 16
        wdFormatOpenDocumentText = 23
        PDF = wdFormatPDF
        ''' <summary>
        ''' The mail's document of a whole-mail sticky PDF, which is merged with the attachment
        ''' PDFs and so is written as PDF.
        ''' </summary>
        ConversionToDocX = wdFormatPDF
        ''' <summary>
        ''' The format the add-in's automatic export writes: the monitored folders make PDFs.
        ''' </summary>
        ConvertToSelectedFormat = wdFormatPDF
    End Enum

    Public Enum typHTMLBodyCopy
        copyBOF = 0
        copyEOF = 1
        copyPlaceHolder = 2
    End Enum

    ''' <summary>
    ''' Used instead of .pdf when the caller asks for a temporary name. The extension check in
    ''' fncConvertRTF2WordDocuments compares the output path against whichever of the two was
    ''' chosen, so a path that already ends in .pdf.tmp gets no second suffix.
    ''' </summary>
    Public Const CONST_PDF_TMP_EXTENSION As String = ".pdf.tmp"
    Public Const CONST_PDF_EXTENSION As String = ".pdf"

    Public Const wdPaperLetter As Integer = 2
    Private Const wdPaperTabloid As Integer = 23
    Private Const wdPaperLedger As Integer = 19
    Private Const wdPaperLegal As Integer = 4
    Private Const wdPaperExecutive As Integer = 5
    Private Const wdPaperA3 As Integer = 6
    Private Const wdPaperA4 As Integer = 7
    Private Const wdPaper11x17 As Integer = 1
    Private Const wdOrientPortrait As Integer = 0
    Private Const wdOrientLandscape As Integer = 1
    ''' <summary>
    ''' Download page that subExecute opens when the user agrees, after Word version 12 reports
    ''' error 4198 during PDF export.
    ''' </summary>
    Public Const PDF_XPS_ADDON_SETUP_URL As String = "http://www.microsoft.com/downloads/details.aspx?familyid=4D951911-3E7E-4AE6-B059-A2E79ED87041&displaylang=en"

    ''' <summary>
    ''' Upper limits, in points, for PageWidth and PageHeight when fncConvertRTF2WordDocuments sizes
    ''' sections from a page size the caller supplies. Larger sizes are clamped to these values and
    ''' get half margins.
    ''' </summary>
    Public Const CONST_POINTS_MAX_WIDTH As Single = 1580
    Public Const CONST_POINTS_MAX_HEIGHT As Single = 1008
    ''' <summary>
    ''' Full and half page margins in points. The half margin is used when the full one would push
    ''' the page past the maximum width or height.
    ''' </summary>
    Private Const CONST_POINTS_MARGIN As Single = 72
    Private Const CONST_POINTS_MARGIN_HALF As Single = 36
    ''' <summary>
    ''' Floor applied to the computed section width and height, so very small content still gets a
    ''' page of at least 300 by 300 points.
    ''' </summary>
    Private Const CONST_POINTS_MIN_WIDTH As Single = 300
    Private Const CONST_POINTS_MIN_HEIGHT As Single = 300
    ''' <summary>
    ''' Assigned to PaperSize on each section before the explicit PageWidth and PageHeight are
    ''' written.
    ''' </summary>
    Private Const CONST_PAPER_CUSTOM As Integer = 41
    Private Const CONST_PAPER_LEGAL As Integer = 4

#End Region

#Region "Main"



#End Region

#Region "Conversion"

    ''' <summary>
    ''' Opens strHTMLTempPath in Word, adjusts its pictures and page setup, and writes it in
    ''' wdSaveFormat. It returns the path actually written, or an empty string when nothing was
    ''' written. Word is reused from the module-level objWordApplication and is not closed here;
    ''' only the document is closed. When Word cannot be obtained or the source file is missing, the
    ''' function returns Nothing instead of an empty string.
    ''' </summary>
    Public Function fncConvertRTF2WordDocuments(ByVal strHTMLTempPath As String, ByVal strOutputFile As String, Optional ByVal wdSaveFormat As typExportToFile = typExportToFile.wdFormatPDF, Optional ByVal blnUseTempPDFExtension As Boolean = False, Optional ByVal blnShutdownWord As Boolean = True, Optional ByVal IntPageWidth As Single = 0, Optional ByVal intPageHeight As Single = 0, Optional ByVal blnAdvancedMode As Boolean = False) As String
        ' Errors raised outside the Resume Next sections go to L11, which logs them and continues
        ' at L7, so the function still returns whatever strExportFile holds at that point.
        On Error GoTo L11

        Dim objWordDocument As Object = Nothing
        Dim objWordDocuments As Object = Nothing
        Dim objWordPageSetup As Object = Nothing
        Dim objWordSections As Object = Nothing
        Dim intMSWordVersion As Integer
        Dim strMSWordVersion As String
        Dim strExportFile As String = ""
        Dim strOutputExtension As String = ""
        Dim intIncludeMarkup As Integer
        Dim intPaperSize As Integer
        Dim intPaperOrientation As Integer

        ' Markup is all or nothing. Any setting other than None passes 7 as the export call's Item
        ' argument, and None passes 0.
        If mGlobal.objGlobalSettings.intIncludeMarkup = enEmailIncludeMarkup.None Then
            intIncludeMarkup = 0
        Else
            intIncludeMarkup = 7
        End If

        ' Advanced mode reads a separate pair of paper settings. Either pair is used only in the
        ' branch below where no explicit page size was passed.
        If blnAdvancedMode = False Then
            intPaperSize = mGlobal.objGlobalSettings.intPaperSize
            intPaperOrientation = mGlobal.objGlobalSettings.intPaperOrientation
        Else
            intPaperSize = mGlobal.objGlobalSettings.intPaperSizeAdvanced
            intPaperOrientation = mGlobal.objGlobalSettings.intPaperOrientationAdvanced
        End If

        ' Make sure the Word object exists.
        If objWordApplication IsNot Nothing Then
            On Error Resume Next
            objWordApplication.Visible = False
            If Err.Number <> 0 Then
                objWordApplication = Nothing
                Err.Clear()
            End If
        End If

        ' Launch Word if it is not already running.
        On Error Resume Next
        If objWordApplication Is Nothing Then
            objWordApplication = GetWordObject()
        End If
        ' When Word cannot be obtained, the function exits without a return value being set, so
        ' callers receive Nothing.
        If objWordApplication Is Nothing Then
            Err.Clear()
            Exit Function
        End If

        ' Chooses the extension the output path must end with. An unrecognised format leaves the
        ' extension empty; Right of length 0 then gives an empty string, which matches, so the
        ' output path is used as given.
        Select Case wdSaveFormat
            Case typExportToFile.wdFormatPDF
                If blnUseTempPDFExtension Then
                    strOutputExtension = CONST_PDF_TMP_EXTENSION
                Else
                    strOutputExtension = CONST_PDF_EXTENSION
                End If

            Case typExportToFile.wdFormatFilteredHTML
                strOutputExtension = ".htm"

            Case typExportToFile.wdFormatDocument
                strOutputExtension = ".doc"

            Case typExportToFile.wdFormatMHT
                strOutputExtension = ".mht"

            Case typExportToFile.wdFormatXPS
                strOutputExtension = ".xps"

            Case typExportToFile.wdFormatRTF
                strOutputExtension = ".rtf"

            Case typExportToFile.wdFormatDocumentDefault
                strOutputExtension = ".docx"

            Case typExportToFile.wdFormatOpenDocumentText
                strOutputExtension = ".odt"

        End Select

        On Error GoTo L11

        On Error Resume Next
        ' Takes the major version from the version string: for 16.0, InStr finds the dot at
        ' position 3 and Mid keeps 16. The number is consulted only when export fails with 4198. A
        ' string without a dot makes Mid fail on length -1; under Resume Next the version then
        ' stays 0.
        strMSWordVersion = objWordApplication.Version
        intMSWordVersion = Mid(strMSWordVersion, 1, InStr(strMSWordVersion, ".", vbBinaryCompare) - 1)

        Dim blnIsWordDocument As Boolean = False
        Dim strFileType As String = ""
        ' Word documents keep their own page layout. Only other inputs, such as the saved mail
        ' HTML, go through the page-size pass below, but pictures are reformatted for both kinds.
        strFileType = LCase(mFileHandling.GetExtensionNameWithoutDotFromFileName(strHTMLTempPath))
        If strFileType = "doc" OrElse strFileType = "docx" Then
            blnIsWordDocument = True
        End If
        ' A missing source file jumps to L9 and returns Nothing without reporting an error.
        If My.Computer.FileSystem.FileExists(strHTMLTempPath) Then
            On Error Resume Next
            objWordDocuments = objWordApplication.Documents
            If objWordDocuments IsNot Nothing Then
                objWordDocument = objWordDocuments.Open(strHTMLTempPath, False)
            End If
            ' Open errors are cleared. A failed open leaves objWordDocument as Nothing, so nothing
            ' is exported and the function returns an empty string through L7.
            Err.Clear()
            If objWordDocument IsNot Nothing Then
                'adjust pictures to standard width
                ReformatInlineShapes(objWordDocument)

                ' Set the page size of each section
                If blnIsWordDocument = False Then
                    objWordSections = objWordDocument.Sections
                    ' Explicit page dimensions override the configured paper size. Both must be
                    ' nonzero; if only one is supplied, the configured size and orientation are
                    ' applied instead.
                    If IntPageWidth <> 0 And intPageHeight <> 0 Then
                        For Each objWordSection As Object In objWordSections
                            Dim SengSectWIDTH As Single
                            Dim SengSectHIGHT As Single
                            Dim SengMaxWidth As Single
                            Dim SengMaxHeight As Single

                            ' Content size is scaled by 0.75, and one full 72-point margin is
                            ' added on each side. Example: width 800 and height 100 give 744 by
                            ' 219, and the height is then raised to the 300 minimum.
                            SengSectWIDTH = (IntPageWidth * 0.75) + 72 + 72
                            SengSectHIGHT = (intPageHeight * 0.75) + 72 + 72

                            If SengSectHIGHT < CONST_POINTS_MIN_HEIGHT Then SengSectHIGHT = CONST_POINTS_MIN_HEIGHT
                            If SengSectWIDTH < CONST_POINTS_MIN_WIDTH Then SengSectWIDTH = CONST_POINTS_MIN_WIDTH

                            objWordPageSetup = objWordSection.PageSetup
                            objWordPageSetup.PaperSize = CONST_PAPER_CUSTOM

                            ' Fallback size that leaves room only for two 36-point half margins.
                            ' It is used when the full-margin size is over the maximum.
                            SengMaxWidth = (IntPageWidth * 0.75) + 72
                            SengMaxHeight = (intPageHeight * 0.75) + 72

                            ' Width has three tiers, for content width w. If 0.75w+144 is within
                            ' 1580, it is used with 72-point margins. Otherwise, if 0.75w+72 fits,
                            ' it is used with 36-point margins. Otherwise the page is 1580 wide
                            ' with 36-point margins. Example: w=2000 gives 1644, too wide, then
                            ' 1572, which fits. w=2200 gives 1794 and 1722, so the width becomes
                            ' 1580.
                            If SengSectWIDTH <= CONST_POINTS_MAX_WIDTH Then
                                objWordPageSetup.LeftMargin = CONST_POINTS_MARGIN
                                objWordPageSetup.RightMargin = CONST_POINTS_MARGIN
                                objWordPageSetup.PageWidth = SengSectWIDTH
                            ElseIf SengMaxWidth <= CONST_POINTS_MAX_WIDTH Then
                                objWordPageSetup.LeftMargin = CONST_POINTS_MARGIN_HALF
                                objWordPageSetup.RightMargin = CONST_POINTS_MARGIN_HALF
                                objWordPageSetup.PageWidth = SengMaxWidth
                            Else
                                objWordPageSetup.LeftMargin = CONST_POINTS_MARGIN_HALF
                                objWordPageSetup.RightMargin = CONST_POINTS_MARGIN_HALF
                                objWordPageSetup.PageWidth = CONST_POINTS_MAX_WIDTH
                            End If
                            ' Height uses the same three tiers against the 1008-point maximum.
                            ' Example: height 1200 gives 1044, too tall, then 972, which fits with
                            ' 36-point margins.
                            If SengSectHIGHT <= CONST_POINTS_MAX_HEIGHT Then
                                objWordPageSetup.TopMargin = CONST_POINTS_MARGIN
                                objWordPageSetup.BottomMargin = CONST_POINTS_MARGIN
                                objWordPageSetup.PageHeight = SengSectHIGHT
                            ElseIf SengMaxHeight <= CONST_POINTS_MAX_HEIGHT Then
                                objWordPageSetup.TopMargin = CONST_POINTS_MARGIN_HALF
                                objWordPageSetup.BottomMargin = CONST_POINTS_MARGIN_HALF
                                objWordPageSetup.PageHeight = SengMaxHeight
                            Else
                                objWordPageSetup.TopMargin = CONST_POINTS_MARGIN_HALF
                                objWordPageSetup.BottomMargin = CONST_POINTS_MARGIN_HALF
                                objWordPageSetup.PageHeight = CONST_POINTS_MAX_HEIGHT
                            End If

                            ' The page setup and the section are released inside the loop, so COM
                            ' references do not pile up across documents with many sections.
                            mOutlookCode.ReleaseCOM(objWordPageSetup, True)
                            objWordPageSetup = Nothing

                            mOutlookCode.ReleaseCOM(objWordSection, True)
                            objWordSection = Nothing

                        Next
                    Else

                        Dim objWordSection As Object = Nothing

                        For Each objWordSection In objWordSections
                            objWordPageSetup = objWordSection.PageSetup
                            ' The configured paper size and orientation codes are passed to Word
                            ' unchanged for every section.
                            objWordPageSetup.PaperSize = intPaperSize
                            objWordPageSetup.Orientation = intPaperOrientation

                            mOutlookCode.ReleaseCOM(objWordPageSetup, True)
                            objWordPageSetup = Nothing

                            mOutlookCode.ReleaseCOM(objWordSection, True)
                            objWordSection = Nothing

                        Next
                    End If
                    mOutlookCode.ReleaseCOM(objWordSections, True)
                    objWordSections = Nothing
                End If

                On Error Resume Next

' Retry target for the 9105 case below, which shortens strOutputFile and jumps back here to
' rebuild the export path from scratch.
ReplaceFile:

                Dim intExtensionLengh As Integer = 0
                intExtensionLengh = Len(strOutputExtension)
                ' The extension is appended unless the lower-cased path already ends with it.
                ' Example: C:\out\mail becomes C:\out\mail.pdf, and C:\out\Mail.PDF is kept as it
                ' is. With the temporary extension, mail.pdf becomes mail.pdf.pdf.tmp, because
                ' .pdf.tmp is what gets compared.
                If Right(LCase(strOutputFile), intExtensionLengh) <> strOutputExtension Then
                    strExportFile = strOutputFile & strOutputExtension
                Else
                    strExportFile = strOutputFile
                End If

                ' The path goes through the truncation helper and then the overwrite-policy
                ' helper, in that order. The function returns this final path, not strOutputFile,
                ' so callers must use the return value to find the file.
                strExportFile = GetTruncatedFullFilePath(strExportFile)
                strExportFile = GetFileNamePathAfterOverwritePolicy(strExportFile)
                ' Alerts are turned off and the document is marked as saved, so Word shows no
                ' prompt during the export or the later Close.
                objWordApplication.DisplayAlerts = 0
                objWordDocument.Saved = True
                On Error Resume Next
                ' The arguments after the format are positional: the file is not opened after
                ' export, the Item argument comes from intIncludeMarkup, and the last flag is the
                ' PDF/A setting converted to Boolean, where any nonzero value is True.
                objWordDocument.ExportAsFixedFormat(strExportFile, wdSaveFormat, False, 0, 0, , , intIncludeMarkup, True, True, 2, True, False, CBool(mGlobal.objGlobalSettings.intPDFACompliant))
                ' When the export fails, SaveAs is tried with the same format. Its own error is
                ' discarded and the export error is raised again. Because Resume Next is active,
                ' the raise only sets Err, and the Select Case below reads it if no file was
                ' produced.
                If Err.Number <> 0 Then
                    Dim intExportErrNumber As Integer = Err.Number
                    Dim strExportErrDescription As String = Err.Description
                    On Error Resume Next
                    objWordDocument.SaveAs(strExportFile, wdSaveFormat)
                    Err.Clear()
                    Err.Raise(intExportErrNumber, , strExportErrDescription)
                End If
                ' Errors are examined only when no file exists, so a SaveAs fallback that did
                ' write the file counts as success and its path is returned. A missing file first
                ' resets the result to an empty string.
                If My.Computer.FileSystem.FileExists(strExportFile) = False Then
                    strExportFile = ""
                    Select Case Err.Number
                        Case 4198 'PDF not available error
                            ' Word version 12 gets an offer to open the add-in download page. Any
                            ' other version, including 0 when the version could not be read, gets
                            ' an informational message.
                            If intMSWordVersion = 12 Then 'Office 2007
                                Dim intMsgBox As MsgBoxResult
                                intMsgBox = MsgBox("To save to PDF/XPS format, you need to download and install the " & vbNewLine & _
                                "'Microsoft Save as PDF or XPS for 2007 Microsoft Office add-in' to your system!" & vbNewLine & vbNewLine & _
                                "Do you want to download it now from Microsoft website?", vbInformation + vbYesNo, "Email to PDF for Outlook")
                                If intMsgBox = MsgBoxResult.Yes Then
                                    subExecute(PDF_XPS_ADDON_SETUP_URL, "", "")
                                End If
                            Else
                                MsgBox("You need to have Microsoft Word 2007/2010 installed to support PDF/XPS format!", vbInformation + vbOKCancel, "Email to PDF for Outlook")
                            End If
                        ' For an invalid-name error, the name part of strOutputFile is cut to its
                        ' first 8 characters in the same folder and the export is retried from
                        ' ReplaceFile. Example: a name part Quarterly report becomes Quarterly,
                        ' and the extension is then added again.
                        Case 9105 '9105 = Invalid object name
                            Err.Clear()
                            Debug.Print("Using short filename, remove file name and path ...")
                            Dim strFolderPath As String
                            Dim strFileName As String
                            strFolderPath = (fncGetFolderPath(strOutputFile))
                            strFileName = (fncGetFileName(strOutputFile))
                            If Len(strFileName) > 8 Then
                                strFileName = Left(strFileName, 8)
                            End If
                            If strFileName <> "" Then
                                strOutputFile = (fncClearEndSlash(strFolderPath) & "\" & strFileName)
                                GoTo ReplaceFile
                            End If
                        ' No error was recorded but no file exists; the empty result stands.
                        Case 0
                        ' Any other error is sent to the shared handler at L11 when the file is
                        ' still missing.
                        Case Else
                            If Not My.Computer.FileSystem.FileExists(strExportFile) Then
                                GoTo L11
                            Else
                                Err.Clear()
                            End If
                    End Select
                    Err.Clear()
                End If
                Err.Clear()
                On Error Resume Next
                ' Closing runs under Resume Next, so a failed export still closes the document and
                ' releases both the document and the Documents collection.
                objWordDocument.Saved = True
                objWordDocument.Close(-1)
                mOutlookCode.ReleaseCOM(objWordDocument, True)
                mOutlookCode.ReleaseCOM(objWordDocuments, True)
            End If
        Else
            GoTo L9
        End If
' Common exit. It clears the local references and returns the export path, or an empty string when
' nothing was written.
L7:
        On Error Resume Next
        objWordSections = Nothing
        objWordDocument = Nothing
        objWordDocuments = Nothing 'Word driver issue

        Return strExportFile
L9:
        Exit Function
' Logs the error through the shared handler, then resumes at L7, so references are cleared and
' strExportFile is still returned.
L11:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "MSOffice.ConvertRTF2WordDocuments")
        Err.Clear()
        Resume L7
    End Function

    ''' <summary>
    ''' Shrinks inline pictures that do not fit the printable area of their section, unless the
    ''' original-size setting is on. fncConvertRTF2WordDocuments calls it before changing page
    ''' sizes, so the area is measured against the page setup the document was opened with.
    ''' </summary>
    Private Sub ReformatInlineShapes(ByRef ActiveDocument As Object)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' Check the width/height of inline shapes and set to boundaries if needed
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        On Error GoTo L0

        On Error Resume Next
        ' Any nonzero original-size setting leaves every picture as it is and skips the
        ' screen-updating toggle.
        If mGlobal.objGlobalSettings.intUseImageOriginalSize <> 0 Then Exit Sub

        ' Screen updating is off for the loop and is switched back on at the end of the normal
        ' path.
        objWordApplication.ScreenUpdating = False

        Dim frmWidth As Single
        Dim frmHeight As Single
        Dim PageWidth As Single
        Dim PageHeight As Single
        Dim LeftMargin As Single
        Dim RightMargin As Single
        Dim Gutter As Single
        Dim TopMargin As Single
        Dim BottomMargin As Single
        Dim objPicure As Object
        Dim objWordSections As Object = Nothing
        Dim objWordPageSetup As Object = Nothing
        Dim objWordSelection As Object = Nothing
        Dim objWordInlineShapes As Object = Nothing
        Dim objWordSection As Object = Nothing

        On Error Resume Next
        With ActiveDocument
            objWordSections = .Sections
            For Each objWordSection In objWordSections
                objWordPageSetup = objWordSection.PageSetup
                With objWordPageSetup
                    LeftMargin = .LeftMargin
                    RightMargin = .RightMargin
                    Gutter = .Gutter
                    TopMargin = .TopMargin
                    BottomMargin = .BottomMargin

                    PageWidth = .PageWidth
                    PageHeight = .PageHeight
                End With

                ' Printable area of the section. Example: a 612 by 792 page with 72-point margins
                ' and no gutter gives 468 by 648.
                frmWidth = PageWidth - LeftMargin - RightMargin - Gutter
                frmHeight = PageHeight - TopMargin - BottomMargin


                objWordSelection = objWordSection.Range
                objWordInlineShapes = objWordSelection.InlineShapes

                For Each objPicure In objWordInlineShapes
                    With objPicure
                        ' The aspect ratio is locked first, so setting Width also rescales Height.
                        ' Example: in a 468 by 648 area, a 936 by 400 picture becomes 468 by 200.
                        ' A 500 by 2000 picture becomes 468 by about 1872, then its height is cut
                        ' to 648 and its width shrinks in proportion.
                        .LockAspectRatio = True

                        If .width > frmWidth Or .Height > frmHeight Then
                            .Width = frmWidth
                            If .Height > frmHeight Then .Height = frmHeight
                            ' The paragraph that holds a resized picture gets a fixed alignment
                            ' and zero left and right indents, so an indent cannot push the
                            ' full-width picture past the margin.
                            With .Range.ParagraphFormat
                                .Alignment = 1
                                .RightIndent = 0
                                .LeftIndent = 0
                            End With
                        End If
                    End With

                    ' Each picture is released as soon as it is handled; the section-level objects
                    ' are released after its last picture.
                    mOutlookCode.ReleaseCOM(objPicure, True)
                    objPicure = Nothing
                Next
                mOutlookCode.ReleaseCOM(objWordInlineShapes, True)
                objWordInlineShapes = Nothing
                mOutlookCode.ReleaseCOM(objWordSelection, True)
                objWordSelection = Nothing
                mOutlookCode.ReleaseCOM(objWordPageSetup, True)
                objWordPageSetup = Nothing
                mOutlookCode.ReleaseCOM(objWordSection, True)
                objWordSection = Nothing

            Next
            mOutlookCode.ReleaseCOM(objWordSections, True)
            objWordSections = Nothing

        End With
        Err.Clear()
        objWordApplication.ScreenUpdating = True
        Err.Clear()
        Exit Sub
L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "MSOffice.ReformatInlineShapes")
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Builds a file name from the item's subject through GetValidWindowsFileName. An empty
    ''' subject, or one that cleans down to nothing, gives Attachment followed by a number from
    ''' GetRandom(100, 999), for example Attachment512. If an error occurs, the handler runs and the
    ''' function returns Nothing.
    ''' </summary>
    Public Function GetAttachmentForwardName(ByVal ouiItem As Object) As String
        On Error GoTo L0
        Dim strEmailName As String
        strEmailName = ouiItem.Subject
        If strEmailName <> "" Then
            strEmailName = GetValidWindowsFileName(strEmailName)
        End If
        If strEmailName = "" Then
            strEmailName = "Attachment" & GetRandom(100, 999)
        End If
        Return strEmailName
L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "MSOffice.GetAttachmentForwardName")
    End Function

    ''' <summary>
    ''' Maps a format code to its extension, including the dot. Codes that are not listed return an
    ''' empty string. There is no .pdf.tmp case here, so 17 always gives .pdf.
    ''' </summary>
    Public Function GetExtensionFromFormatIndex(ByVal intFormatIndex As Integer) As String
        Dim strExtension As String = ""
        Select Case intFormatIndex
            Case typExportToFile.wdFormatDocument
                strExtension = ".doc"
            Case typExportToFile.wdFormatFilteredHTML
                strExtension = ".htm"
            Case typExportToFile.wdFormatMHT
                strExtension = ".mht"
            Case typExportToFile.wdFormatPDF
                strExtension = ".pdf"
            Case typExportToFile.wdFormatXPS
                strExtension = ".xps"
            Case typExportToFile.wdFormatRTF
                strExtension = ".rtf"
            Case typExportToFile.wdFormatDocumentDefault
                strExtension = ".docx"
            Case typExportToFile.wdFormatOpenDocumentText
                strExtension = ".odt"
        End Select
        Return strExtension
    End Function


    ''' <summary>
    ''' Removes the extension only when it is one of the listed output extensions and matches the
    ''' extension for intFormatIndex. Example: C:\a\report.pdf with 17 gives C:\a\report. The same
    ''' path with 16 (.docx) is returned unchanged, and so is C:\a\report.txt with any index.
    ''' </summary>
    Public Function GetFilePathWithoutExtension(ByVal strFilePath As String, ByVal intFormatIndex As Integer) As String
        On Error GoTo L0

        Dim intLastDot As Integer
        Dim strFilePathWithoutExtension As String = strFilePath

        Dim strExtension As String = mFileHandling.GetExtensionNameFromFileName(strFilePath)
        If strExtension <> "" Then
            Dim blnHasSameExtension As Boolean = False

            Select Case LCase(strExtension)
                Case ".pdf", ".doc", ".htm", ".mht", ".xps", ".rtf", ".docx", ".odt"
                    If LCase(GetExtensionFromFormatIndex(intFormatIndex)) = LCase(strExtension) Then
                        blnHasSameExtension = True
                    End If
            End Select

            If blnHasSameExtension Then


                ' Cuts at the last dot in the whole path. intLastDot is reduced by one, so the dot
                ' itself is dropped as well.
                intLastDot = InStrRev(strFilePath, ".")
                If intLastDot <> 0 Then
                    intLastDot -= 1
                    strFilePathWithoutExtension = Left(strFilePath, intLastDot)
                End If
            End If


        End If

        Return strFilePathWithoutExtension


' Reached only on error; the function then returns Nothing.
L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileModule.GetFilePathWithoutExtension")
    End Function

    ''' <summary>
    ''' Drops the last path segment and keeps the trailing backslash. Example: C:\a\b gives C:\a\.
    ''' The backslash is searched for in the trimmed copy, but the cut is made on the original
    ''' string. A path with no backslash gives Left(…, 0), an empty string.
    ''' </summary>
    Public Function GetParentFolderFromChildFolderPath(ByVal strFolderPath As String) As String

        Dim strParentFolderPath As String = fncClearEndSlash(strFolderPath)

        Dim intLastSlash As Integer = InStrRev(strParentFolderPath, "\")
        strParentFolderPath = Left(strFolderPath, intLastSlash)

        Return strParentFolderPath
    End Function

    ''' <summary>
    ''' Replaces spaces with [WS] and pipe characters with [PB], so the result contains neither.
    ''' DecodeFriendlyCommandParameter reverses it. Example: a b|c becomes a[WS]b[PB]c.
    ''' </summary>
    Public Function EncodeFriendlyCommandParameter(ByVal strParameter As String) As String
        Dim strEncodedString As String

        strEncodedString = Replace(strParameter, " ", "[WS]")
        strEncodedString = Replace(strEncodedString, "|", "[PB]")

        Return strEncodedString
    End Function

    ''' <summary>
    ''' Turns every [WS] back into a space and every [PB] into a pipe. Text that already contained
    ''' those tokens before encoding does not come back unchanged.
    ''' </summary>
    Public Function DecodeFriendlyCommandParameter(ByVal strEncodedString As String) As String
        Dim strDecodedString As String

        strDecodedString = Replace(strEncodedString, "[WS]", " ")
        strDecodedString = Replace(strDecodedString, "[PB]", "|")

        Return strDecodedString
    End Function

    ''' <summary>
    ''' Writes the mail item to an .htm file and returns its path, or Nothing when no file results.
    ''' The file is a random 7-character name in the folder from GetWindowsTempEpoFolder, or
    ''' strFilePath with .htm added. With the memo-first-page setting on, Outlook's HTML save is
    ''' used and subConvertToMemoHtml adds the sender name as a heading. Otherwise the item is
    ''' opened through the RDO session and saved with a format code chosen from the header and
    ''' address settings.
    ''' </summary>
    Public Function ReplaceinlineImageCIDToFilePath(ByVal ouiItem As Object, Optional ByVal strFilePath As String = "") As String
        Dim strNewDocumentPath As String
        Dim strTempFolderPath As String = ""
        Dim strNewDocumentName As String
        Dim strMessageClass As String = ""
        Dim objRdoSafeMessage As Object = Nothing
        Dim strTempMsgChild As String = ""
        Dim strFolderNameSenderName As String = ""
        On Error Resume Next

        If strFilePath = "" Then
            strTempFolderPath = fncClearEndSlash(GetWindowsTempEpoFolder)

            strNewDocumentName = mFileHandling.GenerateRandomString(7)
            strNewDocumentPath = strTempFolderPath & "\" & strNewDocumentName & ".htm"
        Else
            strNewDocumentPath = strFilePath & ".htm"
        End If
        ' Memo mode reads the sender name before saving, because subConvertToMemoHtml needs it
        ' once the file exists.
        If objGlobalSettings.intUseMemoFirstPageEmailInPdf <> enUseMemoFirstPageEmailInPdf.Disabled Then
            GetSafeFieldValue(ouiItem, "SenderName", strFolderNameSenderName)

            ouiItem.SaveAs(strNewDocumentPath, Microsoft.Office.Interop.Outlook.OlSaveAsType.olHTML)
        Else
            ' If the RDO session cannot be started, the function returns Nothing and writes no
            ' file.
            If StartRdoSession() = False Then Exit Function
            Dim objRdoMessage As Object = Nothing
            Dim strEntryID As String = ""
            If objRdoSession IsNot Nothing Then
                On Error Resume Next
                strEntryID = ouiItem.EntryID
                ' An item without an EntryID is first written to a temporary .msg file so that RDO
                ' can open it. That file is deleted once the item has been saved.
                If strEntryID = "" Then
                    strTempMsgChild = fncClearEndSlash(GetWindowsTempEpoFolder) & "\" & mFileHandling.GenerateRandomString(7) & ".msg"
                    ouiItem.SaveAs(strTempMsgChild, Microsoft.Office.Interop.Outlook.OlSaveAsType.olMSG)

                    If My.Computer.FileSystem.FileExists(strTempMsgChild) Then
                        On Error Resume Next
                        objRdoMessage = objRdoSession.GetMessageFromMsgFile(strTempMsgChild)
                        Err.Clear()
                    End If


                Else
                    On Error Resume Next
                    ' If the lookup by ID fails, the session is shut down and the lookup is
                    ' retried once on a freshly started session. A second failure leaves
                    ' objRdoMessage as Nothing, and the Outlook fallback below is used.
                    objRdoMessage = objRdoSession.GetMessageFromID(strEntryID)
                    If Err.Number <> 0 Then
                        mRedemption.subShutdownRdoSession(False)

                        If StartRdoSession() = False Then Exit Function
                        On Error Resume Next
                        objRdoMessage = objRdoSession.GetMessageFromID(strEntryID)
                    End If
                    Err.Clear()
                End If
                If objRdoMessage IsNot Nothing Then
                    On Error Resume Next
                    strMessageClass = objRdoMessage.MessageClass
                    ' Message classes that extend IPM.NOTE but are not exactly IPM.NOTE are
                    ' decrypted first, and the decrypted copy is the one saved. Example:
                    ' IPM.Note.X takes this branch and IPM.Note does not. If decryption returns
                    ' Nothing, no file is written and the function returns Nothing.
                    If UCase(strMessageClass) <> "IPM.NOTE" And InStr(UCase(strMessageClass), "IPM.NOTE") > 0 Then
                        On Error Resume Next
                        objRdoSafeMessage = objRdoMessage.GetDecryptedMessage
                        If objRdoSafeMessage IsNot Nothing Then
                            ' The save format code depends on three settings. Discarding headers
                            ' picks one of two codes by body format. Otherwise rich-text bodies
                            ' get one code, and other bodies get a code chosen by the
                            ' discard-addresses setting. The codes go to RDO unchanged.
                            If objGlobalSettings.intDiscardMessageHeaders <> enDiscardHeaders.No Then
                                If objRdoSafeMessage.BodyFormat = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatRichText Then
                                    objRdoSafeMessage.SaveAs(strNewDocumentPath, 1026)
                                Else
                                    objRdoSafeMessage.SaveAs(strNewDocumentPath, 1028)
                                End If
                            Else
                                If objRdoSafeMessage.BodyFormat = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatRichText Then
                                    objRdoSafeMessage.SaveAs(strNewDocumentPath, 1)
                                Else
                                    If objGlobalSettings.intDiscardEmailAddresses <> enDiscardEmailAddresses.No Then
                                        objRdoSafeMessage.SaveAs(strNewDocumentPath, 1033)
                                    Else
                                        objRdoSafeMessage.SaveAs(strNewDocumentPath, 1032)
                                    End If
                                End If
                            End If
                            If objGlobalSettings.intUseMemoFirstPageEmailInPdf <> enUseMemoFirstPageEmailInPdf.Disabled Then
                                strFolderNameSenderName = objRdoSafeMessage.SenderName
                            End If

                        End If
                        ReleaseCOM(objRdoSafeMessage, True)
                        objRdoSafeMessage = Nothing
                    Else
                        ' Same format choice as for the decrypted copy above, applied to the
                        ' message as it was opened.
                        If objGlobalSettings.intDiscardMessageHeaders <> enDiscardHeaders.No Then
                            If objRdoMessage.BodyFormat = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatRichText Then
                                objRdoMessage.SaveAs(strNewDocumentPath, 1026)
                            Else
                                objRdoMessage.SaveAs(strNewDocumentPath, 1028)
                            End If
                        Else
                            If objRdoMessage.BodyFormat = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatRichText Then
                                objRdoMessage.SaveAs(strNewDocumentPath, 1)
                            Else
                                If objGlobalSettings.intDiscardEmailAddresses <> enDiscardEmailAddresses.No Then
                                    objRdoMessage.SaveAs(strNewDocumentPath, 1033)
                                Else
                                    objRdoMessage.SaveAs(strNewDocumentPath, 1032)
                                End If
                            End If
                        End If
                        If objGlobalSettings.intUseMemoFirstPageEmailInPdf <> enUseMemoFirstPageEmailInPdf.Disabled Then
                            strFolderNameSenderName = objRdoMessage.SenderName
                        End If

                    End If
                Else
                    ' When RDO could not open the item, Outlook's own HTML save is used instead.
                    On Error Resume Next
                    If objGlobalSettings.intUseMemoFirstPageEmailInPdf <> enUseMemoFirstPageEmailInPdf.Disabled Then
                        GetSafeFieldValue(ouiItem, "SenderName", strFolderNameSenderName)
                    End If
                    ouiItem.SaveAs(strNewDocumentPath, Microsoft.Office.Interop.Outlook.OlSaveAsType.olHTML)
                    Err.Clear()
                End If
                mOutlookCode.ReleaseCOM(objRdoMessage, True)
                objRdoMessage = Nothing
                Err.Clear()
            End If
            ' An empty EntryID means the temporary .msg path was used. It is removed whether or
            ' not RDO managed to read it.
            If strEntryID = "" Then
                On Error Resume Next
                My.Computer.FileSystem.DeleteFile(strTempMsgChild)
                Err.Clear()
            End If
        End If

        ' The memo heading is added only when a sender name was found. The return value depends
        ' only on whether the file exists.
        If My.Computer.FileSystem.FileExists(strNewDocumentPath) Then
            If objGlobalSettings.intUseMemoFirstPageEmailInPdf <> enUseMemoFirstPageEmailInPdf.Disabled And strFolderNameSenderName <> "" Then
                subConvertToMemoHtml(strNewDocumentPath, strFolderNameSenderName)
            End If
            Return strNewDocumentPath
        Else
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Rewrites the HTML file in place, putting a title, a bold level-one heading of the sender
    ''' name and a horizontal rule before the original markup. The name is HTML-encoded first, so
    ''' characters such as &lt; and &amp; in it show as text. The original content is kept whole
    ''' after the heading, including its own html and body tags.
    ''' </summary>
    Private Sub subConvertToMemoHtml(ByVal strHtmlTempFilePath As String, ByVal UserName As String)
        On Error GoTo L0
        Dim strNewMSG As String = ""
        Dim strHtmlTempFile As String = ""
        Dim strHtmlTitleTemplate As String
        Dim strHtmlTopTemplate As String

        strHtmlTopTemplate = "<hr style='height:3px;border:none;color:#000000;' /><br>"

        UserName = System.Net.WebUtility.HtmlEncode(UserName)
        strHtmlTitleTemplate = "<html><head><title>" & UserName & "</title></head><body><h1><b>" & UserName & "</b></h1>" & strHtmlTopTemplate
        Dim strHtmlBottomTemplate As String = "<body></html>"
        strHtmlTempFile = My.Computer.FileSystem.ReadAllText(strHtmlTempFilePath)
        strNewMSG = strHtmlTitleTemplate & strHtmlTempFile & strHtmlBottomTemplate
        My.Computer.FileSystem.WriteAllText(strHtmlTempFilePath, strNewMSG, False)
        Exit Sub
L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "MSOffice.subConvertToMemoHtml")
    End Sub


    ''' <summary>
    ''' For each field of type 67 and each shape that has link information, stores the picture
    ''' inside the document and breaks the link, so the document no longer reads the linked file.
    ''' The undo history is cleared after each change, and all errors are ignored under Resume Next.
    ''' </summary>
    Private Sub EmbedImages(ByRef ActiveDocument As Object)
        On Error Resume Next
        Dim objLinkedDocuments As Object
        Dim ashape As Object
        ' convert to embed
        For Each objLinkedDocuments In ActiveDocument.fields
            If objLinkedDocuments.Type = 67 Then
                objLinkedDocuments.LinkFormat.SavePictureWithDocument = True
                objLinkedDocuments.LinkFormat.BreakLink()
                ActiveDocument.UndoClear()
            End If
        Next
        For Each ashape In ActiveDocument.Shapes
            If ashape.LinkFormat Is Nothing = False Then
                ashape.LinkFormat.SavePictureWithDocument = True
                ashape.LinkFormat.BreakLink()
                ActiveDocument.UndoClear()
            End If
        Next
        Err.Clear()
        objLinkedDocuments = Nothing
        ashape = Nothing
    End Sub

#End Region

#Region "Attachments"


    ''' <summary>
    ''' Saves the item's attachments into a new folder under strFolderPath, named strFolderName plus
    ''' _Attachments, and returns that folder path. If the folder already exists, a two-digit random
    ''' suffix is added, for example Mail_Attachments42\. Returns Nothing when there are no
    ''' attachments, the folder cannot be created or the item cannot be resolved. Unlike
    ''' subSaveAttachmentsToFolder, it does not unpack .msg, .eml or .zip files.
    ''' </summary>
    Public Function subSaveAttachmentsToFolder2(objItem As Object, strFolderPath As String, strFolderName As String, blnExcludeInline As Boolean, blnExcludeHidden As Boolean) As String
        On Error GoTo L2

        Dim objAttachments As Object = Nothing
        Dim objAttachment As Object = Nothing
        Dim blnValidAttachment As Boolean
        Dim strExtension As String
        Dim strAttachmentName As String
        Dim strSaveName As String
        Dim strFullPath As String
        Dim blnOkToSave As Boolean
        Dim strAttachmentsFolderPath As String
        Dim strCurrentEmailContent As String = ""
        Dim objActualOwnerItem As Object = Nothing

        On Error Resume Next
        objAttachments = objItem.Attachments
        ' No attachments, or a failed Attachments call, ends the function before any folder is
        ' created.
        If objAttachments.Count = 0 Then
            Exit Function
        End If

        If Err.Number <> 0 Then
            Exit Function
        End If

        strAttachmentsFolderPath = fncClearEndSlash(strFolderPath) & "\" & strFolderName & "_Attachments"
        strAttachmentsFolderPath = GetTruncatedFullFolderPath(strAttachmentsFolderPath, 0)

        If My.Computer.FileSystem.DirectoryExists(strAttachmentsFolderPath) Then
            strAttachmentsFolderPath = fncClearEndSlash(strFolderPath) & "\" & strFolderName & "_Attachments" & GetRandom(10, 99) & "\"
            strAttachmentsFolderPath = GetTruncatedFullFolderPath(strAttachmentsFolderPath, 0)
        End If

        On Error GoTo L2
        If My.Computer.FileSystem.DirectoryExists(strAttachmentsFolderPath) = False Then
            On Error Resume Next
            My.Computer.FileSystem.CreateDirectory(strAttachmentsFolderPath)
            If Err.Number <> 0 Then
                Err.Clear()
                Exit Function
            End If
        End If

        Dim objItemInMSG As Object = Nothing
        On Error GoTo L2
        'adding new 5.7
        objActualOwnerItem = GetSafeObject(objItem)
        strCurrentEmailContent = GetSafeBody(objActualOwnerItem)
        Dim strOwnerItemSubject As String = ""
        If objActualOwnerItem Is Nothing Then Exit Function

        If My.Computer.FileSystem.DirectoryExists(strAttachmentsFolderPath) Then
            objItemInMSG = objActualOwnerItem.Attachments
            If objItemInMSG IsNot Nothing Then
                On Error Resume Next
                If objItemInMSG.Count > 0 Then
                    On Error Resume Next
                    For Each objAttachment In objItemInMSG
                        strAttachmentName = ""
                        If Err.Number <> 0 Then
                            Exit For
                        End If
                        On Error Resume Next
                        ' Only the leaf name is used, so the joined path gets no extra directory
                        ' parts from the attachment's name. A failure reading FileName stops the
                        ' loop for all remaining attachments.
                        strOwnerItemSubject = GetAttachmentLeafName(objAttachment.FileName)
                        If Err.Number <> 0 Then
                            Exit For
                        End If
                        On Error Resume Next
                        strExtension = LCase(mFileHandling.GetExtensionNameWithoutDotFromFileName(strOwnerItemSubject))
                        blnValidAttachment = True
                        ' An image attachment whose field &H3712001E value occurs in the body
                        ' text, compared case-sensitively, is treated as inline and skipped when
                        ' blnExcludeInline is True. Attachments that are not images are never
                        ' treated as inline.
                        strAttachmentName = Trim(objAttachment.fields(&H3712001E))
                        If strAttachmentName <> "" And IsImageFile(strOwnerItemSubject) Then
                            If InStr(strCurrentEmailContent, strAttachmentName, CompareMethod.Binary) > 0 Then
                                If blnExcludeInline = True Then
                                    blnValidAttachment = False
                                End If
                            End If
                        End If
                        ' An attachment whose field &H7FFE000B reads True is skipped when
                        ' blnExcludeHidden is set.
                        If objAttachment.fields(&H7FFE000B) = True Then
                            If blnExcludeHidden = True Then
                                blnValidAttachment = False
                            End If
                        End If
                        If blnValidAttachment = True Then
                            strSaveName = strOwnerItemSubject

                            If strSaveName <> "" Then
                                strFullPath = fncClearEndSlash(strAttachmentsFolderPath) & "\" & strSaveName

                                ' When the path is over 255 characters, the last four characters
                                ' of the name are dropped and the rest is cleaned with
                                ' GetValidWindowsFileName. Example: report.pdf becomes report.
                                If Len(strFullPath) > 255 Then
                                    strSaveName = Left(strOwnerItemSubject, Len(strOwnerItemSubject) - 4)
                                    strFullPath = fncClearEndSlash(strAttachmentsFolderPath) & "\" & GetValidWindowsFileName(strSaveName)
                                End If

                                ' If the file already exists and the overwrite setting is Yes, the
                                ' old file stays and the new one gets a suffix, for example
                                ' invoice_42.pdf. With any other setting the old file is deleted
                                ' and its name reused; the suffix is the fallback when deletion
                                ' fails.
                                If My.Computer.FileSystem.FileExists(strFullPath) = True Then
                                    blnOkToSave = True
                                    If objGlobalSettings.intOverwriteAttachments <> enOverwriteAttachments.Yes Then
                                        blnOkToSave = False
                                        On Error Resume Next
                                        My.Computer.FileSystem.DeleteFile(strFullPath)
                                        If Err.Number <> 0 Then
                                            blnOkToSave = True
                                        End If
                                        Err.Clear()
                                    End If
                                    If blnOkToSave = True Then
                                        strExtension = mFileHandling.GetExtensionNameFromFileName(strOwnerItemSubject)
                                        strSaveName = mFileHandling.GetFileNameWithoutExtension(strOwnerItemSubject)
                                        strSaveName = strSaveName & "_" & GetRandom(10, 99) & strExtension
                                        strFullPath = fncClearEndSlash(strAttachmentsFolderPath) & "\" & strSaveName
                                    End If
                                End If
                                On Error Resume Next
                                ' Save errors are cleared, so an attachment that fails to save is
                                ' simply absent from the folder.
                                objAttachment.SaveAsFile(strFullPath)
                                Err.Clear()
                            End If
                        End If
                        ReleaseCOM(objAttachment, True)
                        objAttachment = Nothing
                    Next
                    Err.Clear()

                    On Error GoTo L2
                End If
            End If
        End If

        objActualOwnerItem = Nothing
        ReleaseCOM(objAttachment, True)
        objAttachment = Nothing
        ReleaseCOM(objAttachments, True)
        objAttachments = Nothing
        ReleaseCOM(objItemInMSG, True)
        objItemInMSG = Nothing

        subSaveAttachmentsToFolder2 = strAttachmentsFolderPath

        Exit Function
L2:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "Main.subSaveAttachmentsToFolder2")
    End Function

    ''' <summary>
    ''' Saves the item's attachments into strFolderPath\strFolderName and returns that folder path.
    ''' Attached .msg, .eml and .zip files are unpacked through ExtractFilesFromMsgEmlZipAttachment
    ''' unless intPDFType is a portfolio or embedding mode. In advanced mode every file in the
    ''' folder is then listed in a frmOrder dialog; otherwise the produced paths are written, one
    ''' per line, to ReorderList.txt. blnCancelAction is set when the dialog is cancelled or the
    ''' item cannot be resolved, and the folder path is still returned in that case.
    ''' </summary>
    Public Function subSaveAttachmentsToFolder(ByVal objItem As Object, ByVal strFolderPath As String, ByVal strFolderName As String, ByVal blnExcludeInline As Boolean, ByVal blnExcludeHidden As Boolean, Optional ByVal blnMultipleMode As Boolean = False, Optional ByVal blnDeleteExistingAttachmentFolder As Boolean = False, Optional ByVal strEmailHtmlFilePath As String = "", Optional ByVal blnAdvancedMode As Boolean = False, Optional ByVal blnNoPDFProcessing As Boolean = False, Optional ByVal intPDFType As enPDFExportMode = enPDFExportMode.None, Optional ByRef blnCancelAction As Boolean = False) As String
        On Error GoTo L6

        Dim objActualOwnerItem As Object = Nothing
        Dim objAttachmentInItem As Object = Nothing
        Dim blnValidAttachment As Boolean
        Dim strExtension As String
        Dim strAttachmentName As String
        Dim strSaveName As String
        Dim strFullPath As String
        Dim blnOkToSave As Boolean
        Dim strAttachmentsFolderPath As String
        Dim strExtractedMsgEmlZipNames As String
        Dim strExtractedMsgEmlZipNamesOrderedFiles As String
        Dim strCurrentEmailContent As String = ""
        Dim strOrderedFilesCommandlinePath As String = ""
        Dim strOrderedFilesListFilePath As String = ""
        Dim objAttachments As Object = Nothing

        On Error Resume Next
        objAttachments = objItem.Attachments

        ' No attachment collection, or an empty one, returns Nothing before any folder is created.
        If objAttachments Is Nothing Then
            Exit Function
        ElseIf objAttachments.Count = 0 Then
            Exit Function
        End If

        If Err.Number <> 0 Then
            Exit Function
        End If

        strAttachmentsFolderPath = fncClearEndSlash(strFolderPath) & "\" & strFolderName
        strAttachmentsFolderPath = GetTruncatedFullFolderPath(strAttachmentsFolderPath, 0)

        ' Single mode gets a fresh folder. An existing one is deleted permanently when
        ' blnDeleteExistingAttachmentFolder is set; otherwise a two-digit suffix is added, for
        ' example Mail57\. Multiple mode reuses an existing folder as it is.
        If blnMultipleMode = False Then
            If My.Computer.FileSystem.DirectoryExists(strAttachmentsFolderPath) Then
                If blnDeleteExistingAttachmentFolder Then
                    On Error Resume Next
                    My.Computer.FileSystem.DeleteDirectory(fncClearEndSlash(strAttachmentsFolderPath), FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                    Err.Clear()
                Else
                    strAttachmentsFolderPath = fncClearEndSlash(strFolderPath) & "\" & strFolderName & GetRandom(10, 99) & "\"
                    strAttachmentsFolderPath = GetTruncatedFullFolderPath(strAttachmentsFolderPath, 0)
                End If
            End If
        End If

        On Error GoTo L6
        If My.Computer.FileSystem.DirectoryExists(strAttachmentsFolderPath) = False Then
            On Error Resume Next
            My.Computer.FileSystem.CreateDirectory(strAttachmentsFolderPath)
            If Err.Number <> 0 Then
                Err.Clear()
                Exit Function
            End If
        End If

        strExtractedMsgEmlZipNamesOrderedFiles = ""
        strExtractedMsgEmlZipNames = ""
        Dim blnHasOwnerAttachments As Boolean = False
        Dim strMissingImagesFileNames As String = ""
        ' The dialog form is created on every call but is filled and shown only in advanced mode.
        ' It is disposed before the normal return and on cancel.
        Dim objfrmOrderCommandline As New frmOrder()
        Dim intFileCounter As Integer = 0
        Dim objItemInMSG As Object = Nothing

        On Error GoTo L6
        objActualOwnerItem = GetSafeObject(objItem)
        strCurrentEmailContent = GetSafeBody(objActualOwnerItem)
        Dim strOwnerItemSubject As String = ""
        ' An item that cannot be resolved is reported as a cancel, even though the folder has
        ' already been created.
        If objActualOwnerItem Is Nothing Then
            blnCancelAction = True
            Return strAttachmentsFolderPath
        End If

        If My.Computer.FileSystem.DirectoryExists(strAttachmentsFolderPath) Then
            ' ReorderList.txt receives the merge list. ExtLst.txt, whose path is set only when PDF
            ' processing is on, receives the names of hidden attachments.
            strOrderedFilesListFilePath = fncClearEndSlash(strAttachmentsFolderPath) & "\ReorderList.txt"
            If blnNoPDFProcessing = False Then strOrderedFilesCommandlinePath = fncClearEndSlash(strAttachmentsFolderPath) & "\ExtLst.txt"
            objItemInMSG = objActualOwnerItem.Attachments


            If objItemInMSG IsNot Nothing Then
                On Error Resume Next
                If objItemInMSG.Count > 0 Then
                    If blnMultipleMode = False Then
                        If blnAdvancedMode Then
                            objfrmOrderCommandline.Tag = (strAttachmentsFolderPath)
                            objfrmOrderCommandline.colFile.Text = ("File")
                            objfrmOrderCommandline.colReceived.Text = ("Size")
                        End If
                    End If
                    On Error Resume Next
                    For Each objAttachmentInItem In objItemInMSG
                        strAttachmentName = ""
                        If Err.Number <> 0 Then
                            Exit For
                        End If
                        On Error Resume Next
                        strOwnerItemSubject = GetAttachmentLeafName(objAttachmentInItem.FileName)
                        If Err.Number <> 0 Then
                            Exit For
                        End If
                        On Error Resume Next
                        strExtension = LCase(mFileHandling.GetExtensionNameWithoutDotFromFileName(strOwnerItemSubject))
                        Select Case LCase(strExtension)
                            ' Container names are shortened with GetFileName25characters before
                            ' saving. The extraction helpers put this name in front of each nested
                            ' file name, so shortening it keeps those names shorter. Other names
                            ' are kept unchanged.
                            Case "msg", "eml", "zip"
                                strOwnerItemSubject = GetFileName25characters(mFileHandling.GetFileNameWithoutExtension(strOwnerItemSubject)) & "." & strExtension
                        End Select
                        blnValidAttachment = True
                        ' blnHasOwnerAttachments is False only for an image whose field &H3712001E
                        ' value occurs in the body, that is, an inline image. Every other saved
                        ' attachment is passed on for extraction and listing.
                        blnHasOwnerAttachments = False
                        strAttachmentName = Trim(objAttachmentInItem.fields(&H3712001E))
                        If strAttachmentName <> "" And IsImageFile(strOwnerItemSubject) Then
                            If InStr(strCurrentEmailContent, strAttachmentName, CompareMethod.Binary) > 0 Then
                                If blnExcludeInline = True Then
                                    blnValidAttachment = False
                                End If
                            Else
                                blnHasOwnerAttachments = True
                            End If
                        Else
                            blnHasOwnerAttachments = True
                        End If

                        ' Hidden attachments are recorded by name, one per line, whether or not
                        ' they are then excluded.
                        If objAttachmentInItem.fields(&H7FFE000B) = True Then
                            If strMissingImagesFileNames = "" Then
                                strMissingImagesFileNames = strOwnerItemSubject
                            Else
                                strMissingImagesFileNames = strMissingImagesFileNames & vbNewLine & strOwnerItemSubject
                            End If
                            If blnExcludeHidden = True Then
                                blnValidAttachment = False
                            End If
                        End If

                        If blnValidAttachment = True Then
                            strSaveName = strOwnerItemSubject

                            If strSaveName <> "" Then
                                strFullPath = fncClearEndSlash(strAttachmentsFolderPath) & "\" & strSaveName

                                ' An over-long path is truncated by GetTruncatedFullFilePath, and
                                ' the extension is put back with a dot. Example: pdf is appended
                                ' as .pdf to the truncated path.
                                If Len(strFullPath) > 255 Then
                                    If strExtension <> "" Then strExtension = "." & strExtension

                                    strFullPath = GetTruncatedFullFilePath(strFullPath) & strExtension
                                End If

                                ' Same overwrite rule as in subSaveAttachmentsToFolder2. At Yes a
                                ' random-suffixed name is used; otherwise the existing file is
                                ' deleted, with the suffix as the fallback.
                                If My.Computer.FileSystem.FileExists(strFullPath) = True Then
                                    blnOkToSave = True
                                    If objGlobalSettings.intOverwriteAttachments <> enOverwriteAttachments.Yes Then
                                        blnOkToSave = False
                                        On Error Resume Next
                                        My.Computer.FileSystem.DeleteFile(strFullPath)
                                        If Err.Number <> 0 Then
                                            blnOkToSave = True
                                        End If
                                        Err.Clear()
                                    End If
                                    If blnOkToSave = True Then
                                        strExtension = mFileHandling.GetExtensionNameFromFileName(strOwnerItemSubject)
                                        strSaveName = mFileHandling.GetFileNameWithoutExtension(strOwnerItemSubject)
                                        strSaveName = strSaveName & "_" & GetRandom(10, 99) & strExtension
                                        strFullPath = fncClearEndSlash(strAttachmentsFolderPath) & "\" & strSaveName
                                    End If
                                End If
                                On Error Resume Next
                                objAttachmentInItem.SaveAsFile(strFullPath)
                                Err.Clear()
                                On Error Resume Next
                                On Error GoTo L6
                                If My.Computer.FileSystem.FileExists(strFullPath) = True Then
                                    ' Extraction is skipped for the portfolio,
                                    ' embedded-attachment, original-attachment and
                                    ' body-with-embedded-attachment modes. In other modes a
                                    ' non-container file returns its own path, so the list gains
                                    ' one line per saved file, plus one line per file produced
                                    ' from a .msg, .eml or .zip. Excluded containers return an
                                    ' empty string and are left out.
                                    If intPDFType <> enPDFExportMode.Portfolio And intPDFType <> enPDFExportMode.EmbedAttachments And intPDFType <> enPDFExportMode.EmailToPdfWithOriginalAttachments And intPDFType <> enPDFExportMode.EmailBodyToPdfPageAndEmbedAttachments Then
                                        If blnHasOwnerAttachments = True Then
                                            strExtractedMsgEmlZipNames = ExtractFilesFromMsgEmlZipAttachment(strSaveName, strFullPath, strAttachmentsFolderPath, intPDFType, False, False)
                                            If strExtractedMsgEmlZipNames <> "" Then
                                                If strExtractedMsgEmlZipNamesOrderedFiles <> "" Then
                                                    strExtractedMsgEmlZipNamesOrderedFiles = strExtractedMsgEmlZipNamesOrderedFiles & vbNewLine & strExtractedMsgEmlZipNames
                                                Else
                                                    strExtractedMsgEmlZipNamesOrderedFiles = strExtractedMsgEmlZipNames
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                Err.Clear()
                            End If
                        End If
                        ReleaseCOM(objAttachmentInItem, True)
                        objAttachmentInItem = Nothing
                    Next
                    Err.Clear()
                    On Error GoTo L6
                    ' Advanced mode lists every file now in the folder, unpacked ones included,
                    ' checked by default, with an icon per extension and a readable size. Each
                    ' list item's key is the file's full path.
                    If blnAdvancedMode Then
                        If My.Computer.FileSystem.DirectoryExists(strAttachmentsFolderPath) Then
                            Dim objAttachmentDirectory As DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(strAttachmentsFolderPath)
                            intFileCounter = objAttachmentDirectory.GetFiles.Length

                            If objAttachmentDirectory IsNot Nothing Then
                                For Each ofoundFile As FileInfo In objAttachmentDirectory.GetFiles
                                    strFullPath = ofoundFile.FullName
                                    strExtension = mFileHandling.GetExtensionNameFromFileName(strFullPath)
                                    ' Holds the extension without its dot, for example pdf, and
                                    ' serves as the image key for the list item.
                                    Dim strFileNameNoExtension As String = mFileHandling.GetExtensionNameWithoutDotFromFileName(strFullPath)
                                    With objfrmOrderCommandline
                                        Dim ico As Icon

                                        If Not .ilFiles.Images.ContainsKey(strExtension) Then
                                            ico = FileAssociatedIcon.GetIconForExtension(strExtension, ShellIconSize.SmallIcon)
                                            .ilFiles.Images.Add(strFileNameNoExtension, ico)
                                        End If
                                        Dim objListVIewItem As ListViewItem
                                        objListVIewItem = .lvFiles.Items.Add(strFullPath, mFileHandling.fncGetFileName(strFullPath), strFileNameNoExtension)
                                        objListVIewItem.SubItems.Add(mFileHandling.GetSizeReadable(ofoundFile.Length))
                                        objListVIewItem.Checked = True
                                    End With
                                Next
                            End If
                            objAttachmentDirectory = Nothing
                        End If

                        ' The dialog is shown only when the folder contains files. Cancelling sets
                        ' blnCancelAction and returns at once.
                        If intFileCounter > 0 Then
                            If objfrmOrderCommandline.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                                blnCancelAction = True
                                objfrmOrderCommandline.Dispose()
                                Return strAttachmentsFolderPath
                            End If
                        End If
                    Else

                        'PDF Merge function
                        If intPDFType <> enPDFExportMode.Portfolio And intPDFType <> enPDFExportMode.EmbedAttachments And intPDFType <> enPDFExportMode.EmailToPdfWithOriginalAttachments Then
                            If strExtractedMsgEmlZipNamesOrderedFiles <> "" Then
                                My.Computer.FileSystem.WriteAllText(strOrderedFilesListFilePath, strExtractedMsgEmlZipNamesOrderedFiles, False)
                            End If
                        End If

                    End If
                End If
            End If
            ' Hidden names are written after either branch, but only when the ExtLst.txt path was
            ' set.
            If strMissingImagesFileNames <> "" Then
                If strOrderedFilesCommandlinePath <> "" Then
                    My.Computer.FileSystem.WriteAllText(strOrderedFilesCommandlinePath, strMissingImagesFileNames, False)
                End If
            End If
        End If

        objActualOwnerItem = Nothing
        ReleaseCOM(objAttachmentInItem, True)
        objAttachmentInItem = Nothing

        objfrmOrderCommandline.Dispose()
        objfrmOrderCommandline = Nothing

        ReleaseCOM(objItemInMSG, True)
        objItemInMSG = Nothing
        ReleaseCOM(objAttachments, True)
        objAttachments = Nothing

        subSaveAttachmentsToFolder = strAttachmentsFolderPath
        Exit Function
L6:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "Main.subSaveAttachmentsToFolder")
    End Function

    ''' <summary>
    ''' Saves attachments the same way as subSaveAttachmentsToFolder but without the dialog, merge
    ''' list or hidden-name file, and returns the folder path. Saved .msg, .eml and .zip files are
    ''' unpacked into the same folder in embed mode, so the embed-specific exclusion settings apply,
    ''' and the list of produced paths is discarded. Returns Nothing when there are no attachments,
    ''' the folder cannot be created or the item cannot be resolved.
    ''' </summary>
    Public Function subSaveAttachmentsToFolderStickyPDF(ByVal objItem As Object, ByVal strFolderPath As String, ByVal strFolderName As String, ByVal blnExcludeInline As Boolean, ByVal blnExcludeHidden As Boolean, Optional ByVal blnMultipleMode As Boolean = False, Optional ByVal blnDeleteExistingAttachmentFolder As Boolean = False, Optional ByVal strEmailHtmlFilePath As String = "", Optional ByVal intPDFType As enPDFExportMode = enPDFExportMode.None) As String
        On Error GoTo L2

        Dim objActualOwnerItem As Object = Nothing
        Dim objAttachmentInItem As Object = Nothing
        Dim blnValidAttachment As Boolean
        Dim strExtension As String
        Dim strAttachmentName As String
        Dim strSaveName As String
        Dim strFullPath As String
        Dim blnOkToSave As Boolean
        Dim strAttachmentsFolderPath As String
        Dim strCurrentEmailContent As String = ""
        Dim objAttachments As Object = Nothing

        On Error Resume Next
        objAttachments = objItem.Attachments

        If objAttachments.Count = 0 Then
            Exit Function
        End If


        If Err.Number <> 0 Then
            Exit Function
        End If

        strAttachmentsFolderPath = fncClearEndSlash(strFolderPath) & "\" & strFolderName
        strAttachmentsFolderPath = GetTruncatedFullFolderPath(strAttachmentsFolderPath, 0)

        ' Folder reuse, deletion and random renaming follow the same rules as in
        ' subSaveAttachmentsToFolder.
        If blnMultipleMode = False Then
            If My.Computer.FileSystem.DirectoryExists(strAttachmentsFolderPath) Then
                If blnDeleteExistingAttachmentFolder Then
                    On Error Resume Next
                    My.Computer.FileSystem.DeleteDirectory(fncClearEndSlash(strAttachmentsFolderPath), FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                    Err.Clear()
                Else
                    strAttachmentsFolderPath = fncClearEndSlash(strFolderPath) & "\" & strFolderName & GetRandom(10, 99) & "\"
                    strAttachmentsFolderPath = GetTruncatedFullFolderPath(strAttachmentsFolderPath, 0)
                End If
            End If
        End If

        On Error GoTo L2
        If My.Computer.FileSystem.DirectoryExists(strAttachmentsFolderPath) = False Then
            On Error Resume Next
            My.Computer.FileSystem.CreateDirectory(strAttachmentsFolderPath)
            If Err.Number <> 0 Then
                Err.Clear()
                Exit Function
            End If
        End If

        Dim objItemInMSG As Object = Nothing

        On Error GoTo L2
        objActualOwnerItem = GetSafeObject(objItem)
        strCurrentEmailContent = GetSafeBody(objActualOwnerItem)
        Dim strOwnerItemSubject As String = ""
        If objActualOwnerItem Is Nothing Then Exit Function

        If My.Computer.FileSystem.DirectoryExists(strAttachmentsFolderPath) Then
            objItemInMSG = objActualOwnerItem.Attachments
            If objItemInMSG IsNot Nothing Then
                On Error Resume Next
                If objItemInMSG.Count > 0 Then
                    On Error Resume Next
                    For Each objAttachmentInItem In objItemInMSG
                        strAttachmentName = ""
                        If Err.Number <> 0 Then
                            Exit For
                        End If
                        On Error Resume Next
                        strOwnerItemSubject = GetAttachmentLeafName(objAttachmentInItem.FileName)
                        If Err.Number <> 0 Then
                            Exit For
                        End If
                        On Error Resume Next
                        strExtension = LCase(mFileHandling.GetExtensionNameWithoutDotFromFileName(strOwnerItemSubject))
                        blnValidAttachment = True
                        strAttachmentName = Trim(objAttachmentInItem.fields(&H3712001E))
                        ' Inline detection is the same as in the other savers: an image whose
                        ' field &H3712001E value occurs in the body is skipped only when
                        ' blnExcludeInline is True.
                        If strAttachmentName <> "" And IsImageFile(strOwnerItemSubject) Then
                            If InStr(strCurrentEmailContent, strAttachmentName, CompareMethod.Binary) > 0 Then
                                If blnExcludeInline = True Then
                                    blnValidAttachment = False
                                End If
                            End If
                        End If
                        If objAttachmentInItem.fields(&H7FFE000B) = True Then
                            If blnExcludeHidden = True Then
                                blnValidAttachment = False
                            End If
                        End If
                        If blnValidAttachment = True Then
                            strSaveName = strOwnerItemSubject

                            If strSaveName <> "" Then
                                strFullPath = fncClearEndSlash(strAttachmentsFolderPath) & "\" & strSaveName

                                If Len(strFullPath) > 255 Then
                                    If strExtension <> "" Then strExtension = "." & strExtension

                                    strFullPath = GetTruncatedFullFilePath(strFullPath) & strExtension
                                End If

                                ' Same overwrite rule as the other savers: a random suffix at Yes,
                                ' otherwise delete and reuse the name, with the suffix as the
                                ' fallback.
                                If My.Computer.FileSystem.FileExists(strFullPath) = True Then
                                    blnOkToSave = True
                                    If objGlobalSettings.intOverwriteAttachments <> enOverwriteAttachments.Yes Then
                                        blnOkToSave = False
                                        On Error Resume Next
                                        My.Computer.FileSystem.DeleteFile(strFullPath)
                                        If Err.Number <> 0 Then
                                            blnOkToSave = True
                                        End If
                                        Err.Clear()
                                    End If
                                    If blnOkToSave = True Then
                                        strExtension = mFileHandling.GetExtensionNameFromFileName(strOwnerItemSubject)
                                        strSaveName = mFileHandling.GetFileNameWithoutExtension(strOwnerItemSubject)
                                        strSaveName = strSaveName & "_" & GetRandom(10, 99) & strExtension
                                        strFullPath = fncClearEndSlash(strAttachmentsFolderPath) & "\" & strSaveName
                                    End If
                                End If
                                On Error Resume Next
                                objAttachmentInItem.SaveAsFile(strFullPath)
                                Err.Clear()
                                On Error Resume Next
                                On Error GoTo L2
                                If My.Computer.FileSystem.FileExists(strFullPath) = True Then
                                    ' Unlike subSaveAttachmentsToFolder, inline images are passed
                                    ' to extraction too. As non-containers they come back as their
                                    ' own path, which is not kept here.
                                    If intPDFType <> enPDFExportMode.Portfolio And intPDFType <> enPDFExportMode.EmbedAttachments And intPDFType <> enPDFExportMode.EmailToPdfWithOriginalAttachments Then
                                        ExtractFilesFromMsgEmlZipAttachment(strSaveName, strFullPath, strAttachmentsFolderPath, intPDFType, False, True)
                                    End If
                                End If
                            End If
                        End If
                        ReleaseCOM(objAttachmentInItem, True)
                        objAttachmentInItem = Nothing
                    Next
                    Err.Clear()
                    On Error GoTo L2
                End If
            End If
        End If

        objActualOwnerItem = Nothing
        ReleaseCOM(objAttachmentInItem, True)
        objAttachmentInItem = Nothing
        ReleaseCOM(objItemInMSG, True)
        objItemInMSG = Nothing
        ReleaseCOM(objAttachments, True)
        objAttachments = Nothing

        Return strAttachmentsFolderPath
L2:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "Main.subSaveAttachmentsToFolderStickyPDF")
    End Function

    ''' <summary>
    ''' Handles one saved file according to its name. .msg, .eml and .zip files are unpacked into
    ''' strAttachmentFolderPath, and the produced paths are returned one per line; any other file
    ''' returns its own path unchanged. Excluded container types return an empty string and stay as
    ''' saved. The Extract functions call back here for each file they produce, so nested containers
    ''' are unpacked at every level.
    ''' </summary>
    Public Function ExtractFilesFromMsgEmlZipAttachment(ByVal strAttachmentName As String, ByVal strAttachmentPath As String, ByVal strAttachmentFolderPath As String, ByVal intPDFType As enPDFExportMode, Optional ByVal blnComposeMode As Boolean = False, Optional blnEmbedMode As Boolean = False) As String
        On Error GoTo L0

        Dim strExtractedFilePaths As String = ""
        Dim blnExcludeMSG As Boolean = False
        Dim blnExcludeEML As Boolean = False
        Dim blnExcludeZip As Boolean = False
        ' Compose mode ignores all exclusion settings. Otherwise blnEmbedMode chooses between the
        ' normal settings and their Embed variants, and each setting counts as on when it is
        ' nonzero.
        If blnComposeMode = False Then
            If blnEmbedMode = False Then
                blnExcludeMSG = (objGlobalSettings.intExcludeMSG <> 0)
                blnExcludeEML = (objGlobalSettings.intExcludeEML <> 0)
                blnExcludeZip = (objGlobalSettings.intExcludeZIP <> 0)
            Else
                blnExcludeMSG = (objGlobalSettings.intExcludeMSGEmbed <> 0)
                blnExcludeEML = (objGlobalSettings.intExcludeEMLEmbed <> 0)
                blnExcludeZip = (objGlobalSettings.intExcludeZIPEmbed <> 0)
            End If
        End If
        ' The type is judged from strAttachmentName, not from the path, so callers must pass the
        ' name the file was saved under.
        If IsMsgFile(strAttachmentName) Then
            If blnExcludeMSG = False Then
                strExtractedFilePaths = ExtractMSGFile(strAttachmentPath, strAttachmentFolderPath, intPDFType, blnComposeMode)

            End If
        ElseIf IsEmlFile(strAttachmentName) Then
            If blnExcludeEML = False Then
                strExtractedFilePaths = ExtractEmlFile(strAttachmentPath, strAttachmentFolderPath, intPDFType, blnComposeMode)
            End If

        ElseIf IsZipFile(strAttachmentName) Then
            If blnExcludeZip = False Then
                strExtractedFilePaths = ExtractZipFile(strAttachmentPath, strAttachmentFolderPath, intPDFType, blnComposeMode)
                On Error Resume Next
                Err.Clear()
            End If
        Else
            strExtractedFilePaths = strAttachmentPath
        End If
        Return strExtractedFilePaths


' On error the handler runs and the function returns Nothing.
L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "Main.ExtractFilesFromMsgEmlZipAttachment")
    End Function

    ''' <summary>
    ''' Converts an .eml file and unpacks its attachments, returning the .htm path first and then
    ''' the paths produced from the attachments, one per line. The EML is imported into a temporary
    ''' .msg with a GUID name in the output folder, saved, and then written to the .htm path;
    ''' afterwards the temporary message and its file are deleted. Inline images go into a
    ''' &lt;name&gt;.eml_files subfolder and their cid: references in the HTML are rewritten to
    ''' point there. Other attachments are saved beside the .htm and passed back to
    ''' ExtractFilesFromMsgEmlZipAttachment.
    ''' </summary>
    Private Function ExtractEmlFile(ByVal strEmlFile As String, ByVal strOutputFolder As String, ByVal intPDFType As enPDFExportMode, Optional ByVal blnComposeMode As Boolean = False) As String
        On Error GoTo L1

        Dim objMSGInEML As Object = Nothing
        Dim strNewFilePath As String = ""
        Dim blnFound As Boolean = False
        Dim strMsgAttachmentExtension As String = ""
        Dim strNewFileName As String = ""
        Dim blnEmbedImageInHtmlBody As Boolean
        Dim strTempMessagePath As String = fncClearEndSlash(strOutputFolder) & "\" & mFileHandling.GenerateGUID & ".msg"
        Dim strEmailName As String = ""

        ' In merge-all mode the .htm name gets two spaces and a dash before the extension; other
        ' modes add plain .htm after the file name.
        If intPDFType = enPDFExportMode.MergeAllAttachmentsAndEmail Then
            strEmailName = fncClearEndSlash(strOutputFolder) & "\" & mFileHandling.fncGetFileName(strEmlFile) & "  -.htm"
        Else
            strEmailName = fncClearEndSlash(strOutputFolder) & "\" & mFileHandling.fncGetFileName(strEmlFile) & ".htm"
        End If

        Dim strAttachmentName As String = ""
        Dim strMSGName As String = ""
        Dim strAttachmentIDInBody As String = ""
        Dim strMsgEmailHtmlGenerated As String = ""
        Dim strNewAttachmentsInMSGPath As String = ""
        Dim strAttachmentPathInMsg As String = ""
        Dim strCombinedExtractedZipPath As String = ""

        ' Without an RDO session the function returns Nothing and writes nothing.
        If StartRdoSession() = False Then Exit Function
        Dim rdoMessage As Object = Nothing

        Dim strAttachmentShortName As String = ""
        Dim strAttachmentFileName As String = ""
        On Error Resume Next
        rdoMessage = objRdoSession.CreateMessageFromMsgFile(strTempMessagePath)
        ' If the temporary message cannot be created, nothing is written here and the function
        ' returns strEmailName alone.
        If Err.Number = 0 Then
            rdoMessage.Import(strEmlFile, 1024)
            rdoMessage.Save()
            rdoMessage.SaveAs(strEmailName, 5)
            ' The generated HTML is held in memory so that cid: references can be rewritten, and
            ' it is written back over the file after the loop.
            strMsgEmailHtmlGenerated = My.Computer.FileSystem.ReadAllText(strEmailName)
            objMSGInEML = rdoMessage.Attachments

            If objMSGInEML.Count > 0 Then
                ' Subfolder for inline images, named after the EML file without its extension plus
                ' .eml_files; for example, Report.eml gives Report.eml_files\.
                strMSGName = mFileHandling.GetFileNameWithoutExtension(strEmlFile)
                strMSGName = strMSGName & ".eml"
                strNewAttachmentsInMSGPath = strMSGName & "_files\"
                strAttachmentPathInMsg = fncClearEndSlash(strOutputFolder) & "\" & strNewAttachmentsInMSGPath

                For Each objMSGAttachment As Object In objMSGInEML
                    blnEmbedImageInHtmlBody = False
                    strAttachmentFileName = GetAttachmentLeafName(objMSGAttachment.FileName)
                    If strAttachmentFileName <> "" Then
                        strAttachmentIDInBody = Trim(objMSGAttachment.Fields(&H3712001E))
                        If blnComposeMode = False Then
                            strMsgAttachmentExtension = LCase(mFileHandling.GetExtensionNameWithoutDotFromFileName(strAttachmentFileName))
                            Select Case LCase(strMsgAttachmentExtension)
                                ' Outside compose mode, each nested file is named after its
                                ' container followed by --- and its own name, with container names
                                ' shortened first by GetFileName25characters. Example: a.pdf
                                ' inside Report.eml becomes Report.eml --- a.pdf.
                                Case "msg", "eml", "zip"
                                    strAttachmentShortName = GetFileName25characters(mFileHandling.GetFileNameWithoutExtension(strAttachmentFileName)) & "." & strMsgAttachmentExtension
                                Case Else
                                    strAttachmentShortName = strAttachmentFileName
                            End Select
                            strNewFileName = strMSGName & " --- " & strAttachmentShortName
                        Else
                            strNewFileName = strAttachmentFileName
                        End If 'End of compose section

                        strNewFilePath = fncClearEndSlash(strOutputFolder) & "\" & strNewFileName
                        ' An attachment counts as inline when cid: followed by its field
                        ' &H3712001E value occurs in the generated HTML, compared
                        ' case-sensitively. Inline files keep their own name and go into the
                        ' subfolder. If the subfolder cannot be created, the rewritten references
                        ' use the bare file name.
                        If strAttachmentIDInBody <> "" And InStr(strMsgEmailHtmlGenerated, "cid:" & strAttachmentIDInBody, CompareMethod.Binary) > 0 Then
                            blnEmbedImageInHtmlBody = True
                            strNewFileName = strAttachmentFileName
                            strNewFilePath = strAttachmentPathInMsg & strNewFileName
                            If My.Computer.FileSystem.DirectoryExists(strAttachmentPathInMsg) = False Then
                                On Error Resume Next
                                My.Computer.FileSystem.CreateDirectory(strAttachmentPathInMsg)
                                If Err.Number Then
                                    Err.Clear()
                                    strNewAttachmentsInMSGPath = ""
                                End If
                            End If
                        Else
                            ' Same overwrite rule as for top-level attachments. The suffixed
                            ' fallback, for example a_42.pdf, is built from the attachment's own
                            ' name without the container prefix.
                            If My.Computer.FileSystem.FileExists(strNewFilePath) Then
                                blnFound = True
                                If objGlobalSettings.intOverwriteAttachments <> enOverwriteAttachments.Yes Then
                                    blnFound = False
                                    On Error Resume Next
                                    My.Computer.FileSystem.DeleteFile(strNewFilePath)
                                    If Err.Number <> 0 Then
                                        blnFound = True
                                    End If
                                    Err.Clear()
                                End If
                                If blnFound = True Then
                                    strMsgAttachmentExtension = mFileHandling.GetExtensionNameFromFileName(strAttachmentFileName)
                                    strNewFileName = mFileHandling.GetFileNameWithoutExtension(strAttachmentFileName)
                                    strNewFileName = strNewFileName & "_" & GetRandom(10, 99) & strMsgAttachmentExtension
                                    strNewFilePath = fncClearEndSlash(strOutputFolder) & "\" & strNewFileName
                                End If
                            End If

                        End If

                        ' Attachments that are not inline are written only when a PDF mode is set;
                        ' inline ones are always written so that the HTML can display them.
                        If intPDFType <> enPDFExportMode.None Or blnEmbedImageInHtmlBody = True Then
                            On Error Resume Next
                            objMSGAttachment.SaveAsFile(strNewFilePath)
                            If My.Computer.FileSystem.FileExists(strNewFilePath) Then
                                strAttachmentIDInBody = Trim(objMSGAttachment.Fields(&H3712001E))
                                ' For an inline image, cid:<id> is replaced with a relative path;
                                ' for example, cid:img1 becomes Report.eml_files\image001.png,
                                ' which resolves from the folder the .htm is in. Anything else,
                                ' including inline attachments that are not images, is handed back
                                ' for recursive extraction.
                                If strAttachmentIDInBody <> "" And IsImageFile(strNewFilePath) And blnEmbedImageInHtmlBody = True Then
                                    strMsgEmailHtmlGenerated = Replace(strMsgEmailHtmlGenerated, "cid:" & strAttachmentIDInBody, strNewAttachmentsInMSGPath & strNewFileName)
                                Else
                                    strAttachmentName = ExtractFilesFromMsgEmlZipAttachment(strNewFileName, strNewFilePath, strOutputFolder, intPDFType, blnComposeMode, False)
                                    If strAttachmentName <> "" Then
                                        If strCombinedExtractedZipPath = "" Then
                                            strCombinedExtractedZipPath = strAttachmentName
                                        Else
                                            strCombinedExtractedZipPath = strCombinedExtractedZipPath & vbNewLine & strAttachmentName
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        Err.Clear()
                        ReleaseCOM(objMSGAttachment, True)
                        objMSGAttachment = Nothing
                    End If
                Next

            End If
            ' The rewritten HTML replaces the file that SaveAs produced.
            My.Computer.FileSystem.WriteAllText(strEmailName, strMsgEmailHtmlGenerated, False)
            ReleaseCOM(objMSGInEML, True)
            objMSGInEML = Nothing
            On Error Resume Next
            ' The temporary message is deleted through RDO before it is released, and its .msg
            ' file is removed below.
            rdoMessage.Delete()
            ReleaseCOM(rdoMessage, True)
            rdoMessage = Nothing
            Err.Clear()
        End If
        On Error Resume Next
        My.Computer.FileSystem.DeleteFile(strTempMessagePath)
        Err.Clear()

        ' The HTML path always comes first, followed by any nested paths, for example the .htm
        ' line and then Report.eml --- a.pdf.
        If strCombinedExtractedZipPath = "" Then
            strCombinedExtractedZipPath = strEmailName
        Else
            strCombinedExtractedZipPath = strEmailName & vbNewLine & strCombinedExtractedZipPath
        End If
        Return strCombinedExtractedZipPath
L1:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "DocumentProcess.ExtractEmlFile")
        Err.Clear()
    End Function

    ''' <summary>
    ''' Follows the same process as ExtractEmlFile but opens the .msg file directly, so no temporary
    ''' message is created or deleted. Inline images go into a &lt;name&gt;.msg_files subfolder.
    ''' Other attachments are written only when intPDFType is not None, and only then passed back
    ''' for extraction.
    ''' </summary>
    Private Function ExtractMSGFile(ByVal strMSGFile As String, ByVal strOutputFolder As String, ByVal intPDFType As enPDFExportMode, Optional ByVal blnComposeMode As Boolean = False) As String
        On Error GoTo L1

        Dim objMSGInEML As Object = Nothing
        Dim strNewFilePath As String = ""
        Dim blnFound As Boolean = False
        Dim strMsgAttachmentExtension As String = ""
        Dim strNewFileName As String = ""
        Dim strEmailName As String = ""
        If intPDFType = enPDFExportMode.MergeAllAttachmentsAndEmail Then
            strEmailName = fncClearEndSlash(strOutputFolder) & "\" & mFileHandling.fncGetFileName(strMSGFile) & "  -.htm"
        Else
            strEmailName = fncClearEndSlash(strOutputFolder) & "\" & mFileHandling.fncGetFileName(strMSGFile) & ".htm"
        End If

        Dim strAttachmentName As String = ""
        Dim strMSGName As String = ""
        Dim strAttachmentIDInBody As String = ""
        Dim strMsgEmailHtmlGenerated As String = ""
        Dim strNewAttachmentsInMSGPath As String = ""
        Dim strAttachmentPathInMsg As String = ""
        Dim strCombinedExtractedZipPath As String = ""

        ' Without an RDO session the function returns Nothing and writes nothing.
        If StartRdoSession() = False Then Exit Function
        Dim blnEmbedImageInHtmlBody As Boolean
        Dim strAttachmentShortName As String
        Dim strAttachmentFileName As String = ""
        Dim rdoMessage As Object = Nothing

        On Error Resume Next
        rdoMessage = objRdoSession.GetMessageFromMsgFile(strMSGFile)
        ' If the .msg cannot be opened, nothing is written and the function returns strEmailName
        ' alone.
        If Err.Number = 0 Then
            rdoMessage.SaveAs(strEmailName, 5)
            strMsgEmailHtmlGenerated = My.Computer.FileSystem.ReadAllText(strEmailName)
            objMSGInEML = rdoMessage.Attachments

            If objMSGInEML.Count > 0 Then
                strMSGName = mFileHandling.GetFileNameWithoutExtension(strMSGFile)
                strMSGName = strMSGName & ".msg"
                strNewAttachmentsInMSGPath = strMSGName & "_files\"
                strAttachmentPathInMsg = fncClearEndSlash(strOutputFolder) & "\" & strNewAttachmentsInMSGPath

                For Each objMSGAttachment As Object In objMSGInEML

                    blnEmbedImageInHtmlBody = False
                    strAttachmentIDInBody = ""
                    strAttachmentIDInBody = Trim(objMSGAttachment.Fields(&H3712001E))
                    strAttachmentFileName = GetAttachmentLeafName(objMSGAttachment.FileName)
                    If blnComposeMode = False Then
                        strMsgAttachmentExtension = LCase(mFileHandling.GetExtensionNameWithoutDotFromFileName(strAttachmentFileName))
                        Select Case LCase(strMsgAttachmentExtension)
                            Case "msg", "eml", "zip"
                                strAttachmentShortName = GetFileName25characters(mFileHandling.GetFileNameWithoutExtension(strAttachmentFileName)) & "." & strMsgAttachmentExtension
                            Case Else
                                strAttachmentShortName = strAttachmentFileName
                        End Select
                        strNewFileName = strMSGName & " --- " & strAttachmentShortName
                    Else
                        strNewFileName = strAttachmentFileName
                    End If 'End of compose section

                    strNewFilePath = fncClearEndSlash(strOutputFolder) & "\" & strNewFileName
                    ' An attachment is inline when cid: followed by its field &H3712001E value
                    ' occurs in the generated HTML, compared case-sensitively. Inline files keep
                    ' their own name in the subfolder.
                    If strAttachmentIDInBody <> "" And InStr(strMsgEmailHtmlGenerated, "cid:" & strAttachmentIDInBody, CompareMethod.Binary) > 0 Then
                        blnEmbedImageInHtmlBody = True
                        strNewFileName = strAttachmentFileName
                        strNewFilePath = strAttachmentPathInMsg & strNewFileName
                        If My.Computer.FileSystem.DirectoryExists(strAttachmentPathInMsg) = False Then
                            On Error Resume Next
                            My.Computer.FileSystem.CreateDirectory(strAttachmentPathInMsg)
                            If Err.Number Then
                                Err.Clear()
                                strNewAttachmentsInMSGPath = ""
                            End If
                        End If
                    Else
                        ' Same overwrite rule as ExtractEmlFile; the suffixed fallback drops the
                        ' container prefix.
                        If My.Computer.FileSystem.FileExists(strNewFilePath) Then
                            blnFound = True
                            If objGlobalSettings.intOverwriteAttachments <> enOverwriteAttachments.Yes Then
                                blnFound = False
                                On Error Resume Next
                                My.Computer.FileSystem.DeleteFile(strNewFilePath)
                                If Err.Number <> 0 Then
                                    blnFound = True
                                End If
                                Err.Clear()
                            End If
                            If blnFound = True Then
                                strMsgAttachmentExtension = mFileHandling.GetExtensionNameFromFileName(strAttachmentFileName)
                                strNewFileName = mFileHandling.GetFileNameWithoutExtension(strAttachmentFileName)
                                strNewFileName = strNewFileName & "_" & GetRandom(10, 99) & strMsgAttachmentExtension
                                strNewFilePath = fncClearEndSlash(strOutputFolder) & "\" & strNewFileName
                            End If
                        End If
                    End If

                    If intPDFType <> enPDFExportMode.None Or blnEmbedImageInHtmlBody = True Then
                        On Error Resume Next
                        objMSGAttachment.SaveAsFile(strNewFilePath)
                        If My.Computer.FileSystem.FileExists(strNewFilePath) Then
                            strAttachmentIDInBody = Trim(objMSGAttachment.Fields(&H3712001E))
                            ' Inline images get the relative subfolder path in place of their cid:
                            ' reference. Other files are extracted only in PDF modes, so in mode
                            ' None a saved inline non-image is left without being listed.
                            If strAttachmentIDInBody <> "" And IsImageFile(strNewFilePath) And blnEmbedImageInHtmlBody = True Then
                                strMsgEmailHtmlGenerated = Replace(strMsgEmailHtmlGenerated, "cid:" & strAttachmentIDInBody, strNewAttachmentsInMSGPath & strNewFileName)
                            ElseIf intPDFType <> enPDFExportMode.None Then
                                strAttachmentName = ExtractFilesFromMsgEmlZipAttachment(strNewFileName, strNewFilePath, strOutputFolder, intPDFType, blnComposeMode, False)
                                If strAttachmentName <> "" Then
                                    If strCombinedExtractedZipPath = "" Then
                                        strCombinedExtractedZipPath = strAttachmentName
                                    Else
                                        strCombinedExtractedZipPath = strCombinedExtractedZipPath & vbNewLine & strAttachmentName
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ReleaseCOM(objMSGAttachment, True)
                    objMSGAttachment = Nothing
                    Err.Clear()
                Next
            End If
            ' The rewritten HTML replaces the file that SaveAs produced.
            My.Computer.FileSystem.WriteAllText(strEmailName, strMsgEmailHtmlGenerated, False)
            ReleaseCOM(objMSGInEML, True)
            objMSGInEML = Nothing
            On Error Resume Next
            ReleaseCOM(rdoMessage, True)
            rdoMessage = Nothing
            Err.Clear()
        End If

        Err.Clear()

        ' The HTML path comes first, followed by any nested paths.
        If strCombinedExtractedZipPath = "" Then
            strCombinedExtractedZipPath = strEmailName
        Else
            strCombinedExtractedZipPath = strEmailName & vbNewLine & strCombinedExtractedZipPath
        End If
        Return strCombinedExtractedZipPath
L1:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "DocumentProcess.ExtractMSGFile")
        Err.Clear()
    End Function

    ''' <summary>
    ''' Extracts every file entry of the archive flat into strOutputFolder and returns the produced
    ''' paths, one per line; the zip's own path is not included. Each extracted file goes back
    ''' through ExtractFilesFromMsgEmlZipAttachment, so non-containers add their own path and nested
    ''' containers add what they produce. Any error jumps to L0, which clears it, and the function
    ''' then returns Nothing instead of the paths collected so far.
    ''' </summary>
    Public Function ExtractZipFile(ByVal strZipFile As String, ByVal strOutputFolder As String, ByVal intPDFType As enPDFExportMode, Optional ByVal blnComposeMode As Boolean = False) As String
        On Error GoTo L0
        Dim strReturnValue As String = ""
        Dim strExtractedFiles As String = ""
        Dim strFileNameInZip As String = ""
        Dim strExtractFilePath As String = ""
        Dim strFileName As String = ""
        Dim strExtension As String = ""
        Dim strExtractedNewFileName As String = ""

        strFileName = mFileHandling.GetFileNameWithoutExtension(strZipFile)
        ' If GetFileNameWithoutExtension gives an empty string, nothing is extracted and an empty
        ' string is returned.
        If strFileName <> "" Then
            strFileName = strFileName & ".zip"
            Using objZipArchive As ZipArchive = ZipFile.OpenRead(strZipFile)
                For Each objZipEntry As ZipArchiveEntry In objZipArchive.Entries
                    If blnComposeMode = False Then
                        strExtension = LCase(mFileHandling.GetExtensionNameWithoutDotFromFileName(objZipEntry.Name))
                        Select Case LCase(strExtension)
                            Case "msg", "eml", "zip"
                                strExtractedNewFileName = GetFileName25characters(mFileHandling.GetFileNameWithoutExtension(objZipEntry.Name)) & "." & strExtension
                            Case Else
                                strExtractedNewFileName = objZipEntry.Name
                        End Select
                        ' Directory entries have an empty Name and are skipped. Only the leaf Name
                        ' is used, so folders inside the archive are flattened. Example:
                        ' docs/a.pdf in Report.zip becomes Report.zip --- a.pdf. In compose mode
                        ' the bare entry name is used.
                        strFileNameInZip = If(objZipEntry.Name <> "", strFileName & " --- " & strExtractedNewFileName, "")
                    Else
                        strFileNameInZip = objZipEntry.Name
                    End If
                    If strFileNameInZip <> "" Then
                        strExtractFilePath = Path.Combine(strOutputFolder, strFileNameInZip)
                        ' ExtractToFile is called with overwrite on, so it replaces an existing
                        ' file at that path.
                        objZipEntry.ExtractToFile(strExtractFilePath, True)
                        If My.Computer.FileSystem.FileExists(strExtractFilePath) Then
                            strExtractedFiles = ExtractFilesFromMsgEmlZipAttachment(strFileNameInZip, strExtractFilePath, strOutputFolder, intPDFType, blnComposeMode, False)
                            If strExtractedFiles <> "" Then
                                If strReturnValue = "" Then
                                    strReturnValue = strExtractedFiles
                                Else
                                    strReturnValue = strReturnValue & vbNewLine & strExtractedFiles
                                End If
                            End If
                        End If
                    End If

                Next
            End Using
        End If
        Return strReturnValue
L0:
        Err.Clear()
    End Function


    ''' <summary>
    ''' Keeps only the text after the last \, / or :, so the result contains none of those
    ''' characters. Nothing, or a leaf that is blank or only dots, returns an empty string, and the
    ''' attachment savers skip empty names. Examples: sub\a.pdf gives a.pdf, C:\x\..\ gives an empty
    ''' string, and a name with no separator is returned whole.
    ''' </summary>
    Private Function GetAttachmentLeafName(ByVal strFileName As String) As String
        If strFileName Is Nothing Then Return ""
        Dim intLastSeparator As Integer = strFileName.LastIndexOfAny(New Char() {"\"c, "/"c, ":"c})
        Dim strLeafName As String = strFileName.Substring(intLastSeparator + 1)
        ' Trimming spaces on both sides of the dot trim makes names such as " . " count as empty
        ' too.
        If strLeafName.Trim().Trim("."c).Trim() = "" Then Return ""
        Return strLeafName
    End Function

#End Region

End Module
