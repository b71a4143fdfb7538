' Wraps the SelectPdf library for a PDF-processing program: it opens password-protected files with
' several SelectPdf object types, stamps watermarks, page numbers, footers and Bates numbers,
' applies encryption and signatures, and exports text or HTML. Every opener follows one pattern. A
' Load or constructor runs under On Error Resume Next, and the resulting Err is inspected.
' CheckIfPasswordIncorrect decides whether the failure is a password problem, and if so the user
' is prompted up to twice. ApplyPasswordSelectPdf decides from global settings whether to protect
' a document and hands the work to SetSecurityPasswords, which reopens the document through the
' PdfSecurityManager overload before saving. Every routine routes unexpected errors to
' mErrorHandling.subGlobalErrorHandler with its own name.
Imports System.Threading
Imports PeldeNor.PdfHelper

Public Module mSelectPdf

    ''' <summary>
    ''' Opens a file into a new PdfDocument and returns True once a constructor call succeeds. It
    ''' uses CorrectPassword if one is supplied, otherwise it tries without a password. A password
    ''' failure prompts through InputBox, and a second failure prompts once more before a message
    ''' box gives up. An empty InputBox answer stops the retries and leaves the result False.
    ''' CorrectPassword receives whatever password was last tried, including "" after a cancel. A
    ''' failure that CheckIfPasswordIncorrect rejects fills sendMessage instead.
    ''' </summary>
    Public Function TryPasswordProtectedPDF_SelectPdf(ByRef pdfObject As SelectPdf.PdfDocument, restrictedPdf As String, Optional ByRef CorrectPassword As String = "", Optional ByRef sendMessage As String = "") As Boolean
10:     On Error GoTo err_Renamed

        ' Stays False on every path except the three successful constructor checks below, so the
        ' missing-file exit and the error handler both return False.
        Dim blnPasswordCorrect As Boolean
20:     blnPasswordCorrect = False
        ' Works on a copy so that the ByRef CorrectPassword is written back only once, after all
        ' prompting is done.
        Dim strCorrectPassword As String
30:     strCorrectPassword = CorrectPassword

40:     If Not My.Computer.FileSystem.FileExists(restrictedPdf) Then
            ' A missing file leaves the result False and sendMessage and CorrectPassword
            ' untouched, with no prompt shown.
            Exit Function
50:     End If

        ' Resume Next makes a constructor failure land in Err instead of jumping to the handler.
        ' VB.NET reports a library exception with no specific Err mapping as Err.Number 5, so any
        ' open failure, not only a password one, reaches the branch below.
        On Error Resume Next
60:     If strCorrectPassword = "" Then
70:         pdfObject = New SelectPdf.PdfDocument(restrictedPdf)

80:     Else
90:         pdfObject = New SelectPdf.PdfDocument(restrictedPdf, strCorrectPassword)

100:    End If

110:    If Err.Number = 5 Then
120:        If CheckIfPasswordIncorrect(Err.Description) Then
                'wrong password has to be entered again
130:            strCorrectPassword = InputBox("The file '" & mPDF.GetPdfNameWithoutTMP(restrictedPdf) & "' requires a password.")
140:            If strCorrectPassword <> "" Then

150:                Err.Clear()
160:                On Error Resume Next

170:                pdfObject = New SelectPdf.PdfDocument(restrictedPdf, strCorrectPassword)

180:                If Err.Number = 5 Then
190:                    strCorrectPassword = InputBox("The password is not valid. Please enter again.")
200:                    If strCorrectPassword <> "" Then
210:                        Err.Clear()
220:                        On Error Resume Next
230:                        pdfObject = New SelectPdf.PdfDocument(restrictedPdf, strCorrectPassword)
240:                        If Err.Number = 0 Then
250:                            blnPasswordCorrect = True
260:                        Else
270:                            MsgBox("Invalid Password." & vbCrLf & vbCrLf & "The action you had initiated cannot be executed to the '" & mPDF.GetPdfNameWithoutTMP(restrictedPdf) & "' file.", vbExclamation)
280:                        End If
290:                    End If
300:                Else
310:                    If Err.Number = 0 Then
320:                        blnPasswordCorrect = True
330:                    End If
340:                End If
350:            End If

360:        Else
370:            blnPasswordCorrect = False

380:            sendMessage = mFileHandling.fncGetFileName(restrictedPdf) & " appears to be an invalid PDF"
390:        End If

400:    Else
410:        If Err.Number = 0 Then
420:            blnPasswordCorrect = True
430:        Else
440:            Err.Clear()
450:        End If
460:    End If

470:    CorrectPassword = strCorrectPassword
480:    TryPasswordProtectedPDF_SelectPdf = blnPasswordCorrect


        ' Keeps normal completion out of the error handler that follows.
        Exit Function
' When the handler reports an error, the function returns its default False, and the ByRef values
' keep whatever had been assigned before the error.
err_Renamed:
500:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.TryPasswordProtectedPDF_SelectPdf")

    End Function

    ''' <summary>
    ''' Classifies a load error message as a password problem. It returns True when the lowercased
    ''' text contains "password", so "Invalid Password supplied" gives True. Otherwise the result is
    ''' the opposite of IsEnglishOS(), so "Bad header" gives False on an English OS and True on any
    ''' other. On a non-English system, therefore, every open failure leads to a password prompt.
    ''' </summary>
    Public Function CheckIfPasswordIncorrect(strSendMessage As String) As Boolean
10:     On Error GoTo err_Renamed


20:     CheckIfPasswordIncorrect = False
30:     If InStr(LCase(strSendMessage), "password") > 0 Then
40:         CheckIfPasswordIncorrect = True
50:     Else
60:         CheckIfPasswordIncorrect = Not IsEnglishOS()
70:     End If
80:     Exit Function

' An error here reports through the global handler, and the function returns False, which callers
' treat as "not a password problem".
err_Renamed:
100:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.CheckIfPasswordIncorrect")
    End Function

    ''' <summary>
    ''' Byte-array version for a PdfRasterizer that the caller has already created. There is no file
    ''' check, and the prompts cannot name a file. The result is assigned directly instead of
    ''' through a local flag, and the retry and cancel rules are the same as for the file-path
    ''' openers. The error-handler label reports under a different routine name from the method
    ''' itself.
    ''' </summary>
    Public Function TryPasswordProtectedPDF_SelectPdf(ByRef pdfObject As SelectPdf.PdfRasterizer, docBytes() As Byte, Optional ByRef CorrectPassword As String = "", Optional ByRef sendMessage As String = "") As Boolean
10:     On Error GoTo err_Renamed

20:     TryPasswordProtectedPDF_SelectPdf = False
        ' Local copy that is written back to CorrectPassword after the prompting, as in the
        ' file-based overloads.
        Dim strCorrectPassword As String
30:     strCorrectPassword = CorrectPassword

50:     On Error Resume Next
        ' An empty password means a plain Load, while a stored password is tried straight away, so
        ' a caller that remembers a password avoids a prompt.
        If strCorrectPassword = "" Then
60:         pdfObject.Load(docBytes)
        Else
601:        pdfObject.Load(docBytes, strCorrectPassword)
        End If

70:     If Err.Number = 5 Then
80:         If CheckIfPasswordIncorrect(Err.Description) Then

                'wrong password has to be entered again
90:             strCorrectPassword = InputBox("The file requires a password.")
100:            If strCorrectPassword <> "" Then
110:                On Error Resume Next
120:                pdfObject.Load(docBytes, strCorrectPassword)
130:                If Err.Number = 5 Then
140:                    strCorrectPassword = InputBox("The password is not valid. Please enter again.")
150:                    If strCorrectPassword <> "" Then
160:                        On Error Resume Next
170:                        pdfObject.Load(docBytes, strCorrectPassword)
180:                        If Err.Number = 0 Then
190:                            TryPasswordProtectedPDF_SelectPdf = True
                            Else
                                ' Reached only after the stored or empty password and both typed
                                ' passwords have failed. The function then returns False.
                                MsgBox("Invalid Password." & vbCrLf & vbCrLf & "The action you had initiated cannot be executed to the file.", vbExclamation)
200:                        End If
210:                    End If
220:                Else
230:                    If Err.Number = 0 Then
240:                        TryPasswordProtectedPDF_SelectPdf = True
250:                    End If
260:                End If
270:            End If

280:        Else
290:            TryPasswordProtectedPDF_SelectPdf = False
                ' Unlike the file-based overloads, this message cannot include a file name because
                ' only bytes were given.
                sendMessage = "File appears to be an invalid PDF"
310:        End If
320:    Else
330:        If Err.Number = 0 Then
340:            TryPasswordProtectedPDF_SelectPdf = True
350:        Else
360:            Err.Clear()
370:        End If
380:    End If

        ' Runs on every path that reaches the end, including a cancelled prompt, which hands ""
        ' back to the caller.
        CorrectPassword = strCorrectPassword
390:    Exit Function

' Errors outside the Resume Next region arrive here, and the function returns False.
err_Renamed:
410:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.TryPasswordProtectedPDF_Rasterizer_pdfDocument")
    End Function

    ''' <summary>
    ''' Shows frmPassword modally with the given prompt and returns the text box contents on OK, or
    ''' "" on any other dialog result. The return type is not declared, so the value comes back as
    ''' Object, and callers compare it as a string. The form is closed and disposed before
    ''' returning, so each call builds a new instance.
    ''' </summary>
    Private Function ShowPasswordDialog(Msg As String, restrictedPdf As String)
10:     On Error GoTo err_Renamed

        ' Starts empty so that a dialog closed without OK yields "", which callers read as a
        ' cancel.
        Dim strPassword As String
20:     strPassword = ""

        ' The form is created per call, so the text box holds no password from an earlier prompt.
        Dim FrmPdfPwd As frmPassword

30:     FrmPdfPwd = New frmPassword

40:     FrmPdfPwd.lblEnterPassword.Text = Msg
50:     FrmPdfPwd.BringToFront()
60:     FrmPdfPwd.TopMost = True
70:     If FrmPdfPwd.ShowDialog() = DialogResult.OK Then
80:         strPassword = FrmPdfPwd.tbPassword.Text
90:     Else
100:        strPassword = ""
110:    End If

120:    If FrmPdfPwd IsNot Nothing Then
            ' Closing and disposing after ShowDialog releases the form's window handle. ShowDialog
            ' hides the form but does not dispose it.
            FrmPdfPwd.Close()
            FrmPdfPwd.Dispose()
        End If
130:    FrmPdfPwd = Nothing

140:    ShowPasswordDialog = strPassword

        ' Prevents the normal path from falling into the error handler.
        Exit Function

' After a reported error, the function returns Nothing, and the callers' String.IsNullOrEmpty test
' treats that as a cancel.
err_Renamed:
160:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.ShowPasswordDialog")
    End Function

    ''' <summary>
    ''' PdfRasterizer version that loads from a path and prompts through ShowPasswordDialog instead
    ''' of InputBox. A cancelled or empty dialog exits at once. That exit returns False and, unlike
    ''' the InputBox overloads, leaves CorrectPassword and sendMessage unchanged.
    ''' </summary>
    Public Function TryPasswordProtectedPDF_SelectPdf(ByRef pdfObject As SelectPdf.PdfRasterizer, restrictedPdf As String, Optional ByRef CorrectPassword As String = "", Optional ByRef sendMessage As String = "") As Boolean
        On Error GoTo err_Renamed

        ' False unless one of the three Load checks reports Err.Number 0.
        Dim blnPasswordCorrect As Boolean
10:     blnPasswordCorrect = False
        ' Holds the password under trial, and it is written back to CorrectPassword only on paths
        ' that reach the end.
        Dim strCorrectPassword As String
20:     strCorrectPassword = CorrectPassword

30:     If Not My.Computer.FileSystem.FileExists(restrictedPdf) Then
            ' A missing path returns False without touching the ByRef arguments.
            Exit Function
        End If

        ' Keeps the Load failure in Err so that the number and the message can be inspected below.
        On Error Resume Next
60:     If strCorrectPassword = "" Then
70:         pdfObject.Load(restrictedPdf)

80:     Else
90:         pdfObject.Load(restrictedPdf, strCorrectPassword)
100:    End If

110:    If Err.Number = 5 Then
120:        If CheckIfPasswordIncorrect(Err.Description) Then
                'wrong password has to be entered again
130:            strCorrectPassword = ShowPasswordDialog("The file '" & mPDF.GetPdfNameWithoutTMP(restrictedPdf) & "' requires a password.", restrictedPdf)
140:            If String.IsNullOrEmpty(strCorrectPassword) Then
                    ' A cancelled first prompt ends here with False. The later test for "" is
                    ' therefore always true when reached.
                    Exit Function
                End If
150:            If strCorrectPassword <> "" Then

160:                On Error Resume Next

170:                pdfObject.Load(restrictedPdf, strCorrectPassword)

180:                If Err.Number = 5 Then
190:                    strCorrectPassword = ShowPasswordDialog("The password is not valid. Please enter again.", restrictedPdf)
200:                    If String.IsNullOrEmpty(strCorrectPassword) Then Exit Function
210:                    If strCorrectPassword <> "" Then

220:                        On Error Resume Next

230:                        pdfObject.Load(restrictedPdf, strCorrectPassword)

240:                        If Err.Number = 0 Then
250:                            blnPasswordCorrect = True
260:                        Else
270:                            MsgBox("Invalid Password." & vbCrLf & vbCrLf & "The action you had initiated cannot be executed to the '" & mPDF.GetPdfNameWithoutTMP(restrictedPdf) & "' file.", vbExclamation)
280:                        End If
290:                    End If
300:                Else
310:                    If Err.Number = 0 Then
320:                        blnPasswordCorrect = True
330:                    End If
340:                End If
350:            End If

360:        Else
370:            blnPasswordCorrect = False
380:            sendMessage = mFileHandling.fncGetFileName(restrictedPdf) & " appears to be an invalid PDF"
390:        End If
400:    Else
410:        If Err.Number = 0 Then
420:            blnPasswordCorrect = True
430:        Else
440:            Err.Clear()
450:        End If
460:    End If

470:    CorrectPassword = strCorrectPassword
480:    TryPasswordProtectedPDF_SelectPdf = blnPasswordCorrect

        ' Keeps the normal return path away from the handler label.
        Exit Function

' The handler reports under the name TryPasswordProtectedPDF_Rasterizer, and the function then
' returns False.
err_Renamed:
500:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.TryPasswordProtectedPDF_Rasterizer")
    End Function
    ''' <summary>
    ''' Creates its own PdfRasterizer and returns it whether or not any Load succeeded. Success
    ''' therefore cannot be read from the return value alone. A cancelled dialog and the error
    ''' handler both exit before the assignment at the end, so on those paths the caller receives
    ''' Nothing. A missing file is not checked first and shows up only as a Load error. The
    ''' prompting and the message texts follow the rasterizer overload above.
    ''' </summary>
    Public Function TryPasswordProtectedPDF_selectPdf2(restrictedPdf As String, Optional ByRef CorrectPassword As String = "", Optional ByRef sendMessage As String = "") As SelectPdf.PdfRasterizer
        ' The handler applies to the New below as well, so a failure to create the rasterizer also
        ' returns Nothing.
        On Error GoTo err_Renamed
        ' Local to this call, so each call yields a separate rasterizer, and a failed load leaves
        ' an unloaded one for the caller.
        Dim pdfObject As New SelectPdf.PdfRasterizer

        ' Copy of the caller's password, and it is written back only when the end is reached.
        Dim strCorrectPassword As String
20:     strCorrectPassword = CorrectPassword


        ' Load errors are inspected through Err below and never reach the handler.
        On Error Resume Next
60:     If strCorrectPassword = "" Then
70:         pdfObject.Load(restrictedPdf)

80:     Else
90:         pdfObject.Load(restrictedPdf, strCorrectPassword)
100:    End If

110:    If Err.Number = 5 Then
120:        If CheckIfPasswordIncorrect(Err.Description) Then
                'wrong password has to be entered again
130:            strCorrectPassword = ShowPasswordDialog("The file '" & mPDF.GetPdfNameWithoutTMP(restrictedPdf) & "' requires a password.", restrictedPdf)
140:            If String.IsNullOrEmpty(strCorrectPassword) Then
                    ' Cancelling the first dialog returns Nothing, and CorrectPassword is not
                    ' updated.
                    Exit Function
                End If
150:            If strCorrectPassword <> "" Then

160:                On Error Resume Next

170:                pdfObject.Load(restrictedPdf, strCorrectPassword)

180:                If Err.Number = 5 Then
190:                    strCorrectPassword = ShowPasswordDialog("The password is not valid. Please enter again.", restrictedPdf)
200:                    If String.IsNullOrEmpty(strCorrectPassword) Then Exit Function
210:                    If strCorrectPassword <> "" Then

220:                        On Error Resume Next

230:                        pdfObject.Load(restrictedPdf, strCorrectPassword)

240:                        If Err.Number = 0 Then
260:                        Else
270:                            MsgBox("Invalid Password." & vbCrLf & vbCrLf & "The action you had initiated cannot be executed to the '" & mPDF.GetPdfNameWithoutTMP(restrictedPdf) & "' file.", vbExclamation)
280:                        End If
290:                    End If
300:                Else
310:                    If Err.Number = 0 Then
330:                    End If
340:                End If
350:            End If

360:        Else
380:            sendMessage = mFileHandling.fncGetFileName(restrictedPdf) & " appears to be an invalid PDF"
390:        End If
400:    Else
410:        If Err.Number = 0 Then
430:        Else
440:            Err.Clear()
450:        End If
460:    End If

470:    CorrectPassword = strCorrectPassword
480:    TryPasswordProtectedPDF_selectPdf2 = pdfObject
        ' The return value was set just above, so leaving here hands back the rasterizer in
        ' whatever load state it ended.
        Exit Function

' After a reported error, the function result remains Nothing.
err_Renamed:
500:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.TryPasswordProtectedPDF_Rasterizer")
    End Function
    ''' <summary>
    ''' Draws an image file as a watermark. The image is loaded and scaled down if it exceeds the
    ''' client rectangle of page 0. It is then centred in that rectangle, clamped to the top-left
    ''' corner, and added to a foreground template the size of page 0. For example, a 595 x 842
    ''' rectangle with a 300 x 200 image gives X = 147.5 and Y = 321. The opacity argument is passed
    ''' to Transparency after rounding with CInt. A missing or unreadable image raises an error,
    ''' which reports and returns False.
    ''' </summary>
    Public Function AddWatermarkImageSelectPdf(ByRef doc As SelectPdf.PdfDocument, watermarkImage As String, Optional watermarkFontOpacity As Single = 40.0!) As Boolean
10:     On Error GoTo err_Renamed

        ' The path is used exactly as given, with no existence check before Image.FromFile.
        Dim strImagePath As String
100:    strImagePath = watermarkImage

110:    Dim image As System.Drawing.Image = System.Drawing.Image.FromFile(strImagePath)
        ' Offsets within the page-0 rectangle that centre the element, computed below from the
        ' element's final size.
        Dim posX As Single
        Dim posY As Single
140:    Dim rect As System.Drawing.RectangleF = New System.Drawing.RectangleF()
150:    rect = doc.Pages(0).ClientRectangle

160:    If (image.Width > rect.Width OrElse image.Height > rect.Height) Then
170:        image = mBestFitImage.ScaleImage(image, CInt(rect.Height), CInt(rect.Width))
180:    End If

190:    Dim element As SelectPdf.PdfImageElement = New SelectPdf.PdfImageElement(0F, 0F, image.Width, image.Height, image)
200:    element.Transparency = CInt(watermarkFontOpacity)

210:    Dim pageCount As Integer = doc.Pages.Count
220:    posX = (rect.Width - element.Width) / 2
230:    posY = (rect.Height - element.Height) / 2

240:    If (posX < 0) Then posX = 0
250:    If (posY < 0) Then posY = 0

260:    element.X = posX
270:    element.Y = posY

280:    Dim template As SelectPdf.PdfTemplate = doc.AddTemplate(doc.Pages(0).ClientRectangle)
290:    template.Background = False
300:    template.Add(element)

        ' Set only after the template holds the element, so True means the image was added.
        AddWatermarkImageSelectPdf = True

        ' Keeps a successful run out of the error handler.
        Exit Function

' The handler reports under the name AddWatermarkImage2, and the result stays False.
err_Renamed:
390:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.AddWatermarkImage2")
    End Function


    ''' <summary>
    ''' Text watermark: the lines are joined with CRLF and drawn in 48pt Helvetica, turned by
    ''' watermarkRotation degrees, through a foreground document template sized from page 0. A
    ''' Nothing colour leaves the colour to the library.
    ''' </summary>
    Public Function AddWatermarkTextSelectPdf(ByRef doc As SelectPdf.PdfDocument, watermarkText() As String, Optional watermarkFontOpacity As Single = 40.0!, Optional watermarkRotation As Single = 0) As Boolean
10:     On Error GoTo err_Renamed

        ' Passed as the colour of the text element below.
        Dim pdfColorObject As SelectPdf.PdfColor = Nothing
100:    Dim font As SelectPdf.PdfFont = doc.AddFont(SelectPdf.PdfStandardFont.Helvetica)
110:    font.Size = 48.0F

        ' Centring offsets computed from the measured text, not from the element box, which spans
        ' the whole page-0 rectangle.
        Dim posX As Single
        Dim posY As Single
130:    Dim rect As System.Drawing.RectangleF = New System.Drawing.RectangleF()
140:    rect = doc.Pages(0).ClientRectangle
150:    Dim strWatermarkText As String = ""
160:    strWatermarkText = String.Join(vbCrLf, watermarkText)
170:    Dim template As SelectPdf.PdfTemplate = doc.AddTemplate(doc.Pages(0).ClientRectangle)
180:    Dim element As SelectPdf.PdfTextElement = New SelectPdf.PdfTextElement(0.0F, 0.0F, doc.Pages(0).ClientRectangle.Width, doc.Pages(0).ClientRectangle.Height, strWatermarkText, font, pdfColorObject)
190:    element.Transparency = CInt(watermarkFontOpacity)
200:    element.Direction = watermarkRotation
        ' GetTextWidth measures the joined string including its CRLF separators, so for several
        ' lines the measured width covers the combined text, not the widest line.
        Dim watermarkWidth As Single
        Dim watermarkHeight As Single
220:    watermarkWidth = element.Font.GetTextWidth(strWatermarkText)
230:    watermarkHeight = element.Font.Height
240:    posX = (rect.Width - watermarkWidth) / 2
250:    posY = (rect.Height - watermarkHeight + 10) / 2

260:    If (posX < 0) Then posX = 0
270:    If (posY < 0) Then posY = 0

280:    element.X = posX
290:    element.Y = posY
300:    template.Background = False
310:    template.Add(element)

        ' Reached only if every step above succeeded, so False means the handler ran.
        AddWatermarkTextSelectPdf = True

        ' Keeps the success path out of the handler.
        Exit Function

' The handler reports as AddWatermarkText2, and the result stays False.
err_Renamed:
570:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.AddWatermarkText2")
    End Function

    ''' <summary>
    ''' Adds a "{page_number} of {total_pages}" stamp and an optional footer caption, each on its
    ''' own document template whose placeholders SelectPdf fills in per page. A location of -1 skips
    ''' the page number. Locations 0 to 2 use a 90-point band at the top, and any other value uses a
    ''' 40-point band at the bottom of the page-0 rectangle. Within a band, 0 and 3 mean left, 1 and
    ''' 4 mean centre, and 2 and 5 mean right. The result is True if either the number or a
    ''' non-blank caption was added.
    ''' </summary>
    Public Function AddPageNumberSelectPdf(ByRef reader As SelectPdf.PdfDocument, Optional intPageNumberLocation As Integer = -1, Optional strFooterCaption As String = "") As Boolean
10:     On Error GoTo err_Renamed

        ' Set to True by either branch, so a call with location -1 and a blank caption returns
        ' False.
        Dim blnAddedPageNumber As Boolean
        ' Starts as False so that a call adding nothing reports False.
        blnAddedPageNumber = False

20:     Dim standardFont As SelectPdf.PdfFont = reader.AddFont(SelectPdf.PdfStandardFont.Helvetica)
30:     standardFont.Size = 11
40:     Dim template As SelectPdf.PdfTemplate = Nothing
50:     Dim te As SelectPdf.PdfTextElement = Nothing
        ' Left and top stay 0 for any location outside -1 to 5, which puts the stamp at the
        ' top-left of the bottom band.
        Dim left As Single
        Dim top As Single

70:     If intPageNumberLocation <> -1 Then
80:         Select Case intPageNumberLocation
                ' The top band is 90 points high and sized from the width of page 0, so every page
                ' is stamped using the dimensions of the first page.
                Case 0, 1, 2
90:                 template = reader.AddTemplate(reader.Pages(0).ClientRectangle.Width, 90.0F)
100:            Case Else
110:                template = reader.AddTemplate(New System.Drawing.RectangleF(0.0F, reader.Pages(0).ClientRectangle.Height - 40.0F, reader.Pages(0).ClientRectangle.Width, 40.0F))
120:        End Select

130:        Select Case intPageNumberLocation
                ' The top offset is 10 in every case, measured from the top of whichever band was
                ' chosen.
                Case 0
140:                left = 50
150:                top = 10
160:            Case 1
170:                left = template.Width / 2
180:                top = 10
190:            Case 2
200:                left = template.Width - 100
210:                top = 10
220:            Case 3
230:                left = 50
240:                top = 10
250:            Case 4
260:                left = template.Width / 2
270:                top = 10
280:            Case 5
290:                left = template.Width - 100
300:                top = 10
310:        End Select

320:        te = New SelectPdf.PdfTextElement(left, top, "{page_number} of {total_pages}", standardFont)
330:        te.ForeColor = System.Drawing.Color.Black

340:        Select Case intPageNumberLocation
                ' The centre and right cases are repositioned using the width of the sample text
                ' "11 of 99" instead of the real text. For a 595-point band and a sample width of
                ' 45, the centre gives (595 - 45) / 2 = 275 and the right gives 595 - 50 - 45 =
                ' 500.
                Case 1
350:                left = (template.Width - te.Font.GetTextWidth("11 of 99")) / 2
360:            Case 2
370:                left = template.Width - 50 - te.Font.GetTextWidth("11 of 99")
380:            Case 4
390:                left = (template.Width - te.Font.GetTextWidth("11 of 99")) / 2
400:            Case 5
410:                left = template.Width - 50 - te.Font.GetTextWidth("11 of 99")
420:        End Select

430:        te.X = left
440:        template.Add(te)
            ' Marks success so that the return value reflects the page-number stamp even when no
            ' caption follows.
            blnAddedPageNumber = True
        End If


1210:   If Trim(strFooterCaption) <> "" Then
1220:       template = reader.AddTemplate(New System.Drawing.RectangleF(0.0F, reader.Pages(0).ClientRectangle.Height - 40.0F, reader.Pages(0).ClientRectangle.Width, 40.0F))
1230:       te = New SelectPdf.PdfTextElement(template.Width / 2, 20, Trim(strFooterCaption), standardFont)
1240:       te.ForeColor = System.Drawing.Color.Black
1250:       te.X = (template.Width - te.Font.GetTextWidth(Trim(strFooterCaption))) / 2
1260:       template.Add(te)
            ' The caption uses its own 40-point bottom template and is centred on its trimmed
            ' width. In the bottom band it can share space with page numbers at locations 3 to 5.
            blnAddedPageNumber = True

1270:   End If

450:    te = Nothing
460:    template = Nothing

470:    AddPageNumberSelectPdf = blnAddedPageNumber

        ' Keeps the success path away from the handler.
        Exit Function

' The handler reports as AddPageNumber, and the function returns False even if one template was
' already added.
err_Renamed:
490:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.AddPageNumber")
    End Function

    ''' <summary>
    ''' Writes a Bates number on every page and keeps a running counter in the registry under
    ''' "BATES_" plus the template name. With batesStartAt = 100 and no stored value, the counter
    ''' starts at 99, and three pages receive 100, 101 and 102. 102 is then stored, so the next run
    ''' continues at 103. Each label is made from prefix, zero-formatted digits and suffix, and is
    ''' placed using the width and height of its own page. The counter is written only after the
    ''' loop, so an error part way through leaves the stored value unchanged.
    ''' </summary>
    Public Function AddBatesSelectPdf(ByRef reader As SelectPdf.PdfDocument, PDFBates As PeldeNor.PdfHelper.cBate) As Boolean
10:     On Error GoTo err_Renamed

20:     Dim strNumbering As String = ""
        ' Read through fNZ with a default of batesStartAt - 1, so the first increment in the loop
        ' yields the number of the first page.
        Dim lngCurrentBatesNumber As Int32
30:     lngCurrentBatesNumber = fNZ(ReadSettingFromRegistry("", "BATES_" & PDFBates.BatesTemplateName, PDFBates.batesStartAt - 1), vbInteger)
40:     Dim te As SelectPdf.PdfTextElement = Nothing
50:     Dim standardFont As SelectPdf.PdfFont = reader.AddFont(GetFontObjectSelectPdf(PDFBates.FontName, False, False))
60:     standardFont.Size = PDFBates.batesFontSize
        ' Loop index over the zero-based page collection, which is empty when the document has no
        ' pages, so nothing is drawn and the stored counter is rewritten unchanged.
        Dim intLastPage As Integer
        ' Not reset inside the loop, so a placement value outside the six cases reuses the
        ' previous page's position, or 0 on the first page.
        Dim top As Single
        Dim left As Single
90:     Dim intPageCount As Integer = reader.Pages.Count

100:    For intLastPage = 0 To intPageCount - 1
110:        lngCurrentBatesNumber = lngCurrentBatesNumber + 1
120:        strNumbering = PDFBates.batesPrefix & mPDF.GetBatesNumberFormat(PDFBates.batesDigits, lngCurrentBatesNumber) & PDFBates.batesSuffix
130:        te = New SelectPdf.PdfTextElement(0, 0, strNumbering, standardFont)
140:        Select Case PDFBates.batesPlacement
                ' Top positions are 10 points from the top edge, and bottom positions are 30
                ' points above the page height. The right-hand cases end the text 50 points from
                ' the right edge, using its measured width.
                Case enBatesPlacement.TopLeft
150:                left = 50
160:                top = 10
170:            Case enBatesPlacement.TopCenter
180:                left = (reader.Pages(intLastPage).ClientRectangle.Width - te.Font.GetTextWidth(strNumbering)) / 2
190:                top = 10
200:            Case enBatesPlacement.TopRight
210:                left = reader.Pages(intLastPage).ClientRectangle.Width - 50 - te.Font.GetTextWidth(strNumbering)
220:                top = 10
230:            Case enBatesPlacement.BottomLeft
240:                left = 50
250:                top = reader.Pages(intLastPage).ClientRectangle.Height - 30
260:            Case enBatesPlacement.BottomCenter
270:                left = (reader.Pages(intLastPage).ClientRectangle.Width - te.Font.GetTextWidth(strNumbering)) / 2
280:                top = reader.Pages(intLastPage).ClientRectangle.Height - 30
290:            Case enBatesPlacement.BottomRight
300:                left = reader.Pages(intLastPage).ClientRectangle.Width - 50 - te.Font.GetTextWidth(strNumbering)
310:                top = reader.Pages(intLastPage).ClientRectangle.Height - 30
320:        End Select

330:        te.ForeColor = System.Drawing.Color.Black
340:        te.X = left
350:        te.Y = top
360:        reader.Pages(intLastPage).Add(te)
370:    Next

380:    WriteSettingToRegistry("", "BATES_" & PDFBates.BatesTemplateName, lngCurrentBatesNumber)

390:    AddBatesSelectPdf = True

        ' Keeps the success path away from the handler.
        Exit Function

' After a reported error, the result is False, and the registry counter keeps its previous value.
err_Renamed:
400:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.AddBates")
    End Function

    ''' <summary>
    ''' Maps a font name, compared case-insensitively, plus bold and italic flags to a SelectPdf
    ''' standard font. Only "COURIER", "HELVETICA" and "TIMES ROMAN" are recognised, the last with a
    ''' space. Any other name, for example "ARIAL", returns plain Helvetica and ignores the flags.
    ''' </summary>
    Public Function GetFontObjectSelectPdf(fontname As String, blnBold As Boolean, blnItalics As Boolean) As SelectPdf.PdfStandardFont
10:     On Error GoTo err_Renamed

        ' The default covers unrecognised names, because the Select Case has no Case Else.
        Dim pdfFontType As SelectPdf.PdfStandardFont
20:     pdfFontType = SelectPdf.PdfStandardFont.Helvetica

40:     Select Case UCase(fontname)
            ' In each family the bold-and-italic test comes first. Otherwise the bold-only branch
            ' would capture that combination and drop the italic.
            Case "COURIER"
50:             If blnBold = True And blnItalics = True Then
                    pdfFontType = SelectPdf.PdfStandardFont.CourierBoldOblique
70:             ElseIf blnBold = True Then
                    pdfFontType = SelectPdf.PdfStandardFont.CourierBold
90:             ElseIf blnItalics = True Then
                    pdfFontType = SelectPdf.PdfStandardFont.CourierOblique
110:            Else
                    pdfFontType = SelectPdf.PdfStandardFont.Courier
130:            End If
140:        Case "HELVETICA"
150:            If blnBold = True And blnItalics = True Then
                    pdfFontType = SelectPdf.PdfStandardFont.HelveticaBoldOblique
170:            ElseIf blnBold = True Then
                    pdfFontType = SelectPdf.PdfStandardFont.HelveticaBold
190:            ElseIf blnItalics = True Then
                    pdfFontType = SelectPdf.PdfStandardFont.HelveticaOblique
210:            Else
                    pdfFontType = SelectPdf.PdfStandardFont.Helvetica
230:            End If
240:        Case "TIMES ROMAN"
250:            If blnBold = True And blnItalics = True Then
                    pdfFontType = SelectPdf.PdfStandardFont.TimesBoldItalic
270:            ElseIf blnBold = True Then
                    pdfFontType = SelectPdf.PdfStandardFont.TimesBold
290:            ElseIf blnItalics = True Then
                    pdfFontType = SelectPdf.PdfStandardFont.TimesItalic
310:            Else
                    pdfFontType = SelectPdf.PdfStandardFont.TimesRoman
330:            End If
340:    End Select

380:    GetFontObjectSelectPdf = pdfFontType

        ' Keeps the mapped font from falling into the handler.
        Exit Function
' After a reported error, the function returns the enum's default value.
err_Renamed:
400:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.GetFontObjectSelectPdf")
    End Function

    ''' <summary>
    ''' Decides whether the output should be encrypted, signed or both, and then calls
    ''' SetSecurityPasswords. ActionType selects which pair of global settings switches the password
    ''' and the signature on, and blnSkipCheck switches both on regardless of those settings.
    ''' Encryption also needs a non-empty open or permissions password in PDFSecurity, and signing
    ''' needs both a signature path and a signature password. The result says only whether
    ''' protection was requested. It does not say whether saving or signing succeeded.
    ''' </summary>
    Public Function ApplyPasswordSelectPdf(originalPdfDoc As SelectPdf.PdfDocument, strOutputPDF As String, PDFSecurity As cSecurity, Optional ByRef SuccessPassword As String = "", Optional blnSkipCheck As Boolean = False) As Boolean
10:     On Error GoTo err_Renamed

        ' Despite its name, this flag also becomes True for a permissions password alone, and it
        ' ends up meaning "apply encryption".
        Dim blnCheckOpenPassword As Boolean
20:     blnCheckOpenPassword = False

        ' Requires both the certificate path and its password to be non-blank after trimming.
        Dim blnApplyAutoSignature As Boolean
30:     blnApplyAutoSignature = False
        ' Set from the per-action settings below, and forced on when blnSkipCheck is True.
        Dim blnApplyPassword As Boolean
50:     blnApplyPassword = False
        ' As with the password flag, an action type outside the listed cases leaves this False.
        Dim blnApplySignature As Boolean
70:     blnApplySignature = False

80:     If Not blnSkipCheck Then
90:         Select Case ActionType
                ' Modify, create and notification regeneration share the file-system settings, and
                ' each remaining action has its own pair. Any other action type leaves both flags
                ' False, so nothing is applied.
                Case enActionType.ModifyPdf, enActionType.PdfCreated, enActionType.reGenerateNotifications
100:                If objGlobalSettings.intSecurityPdfFileSystem <> 0 Then
110:                    blnApplyPassword = True
120:                End If
130:                If objGlobalSettings.intSignaturePdfFileSystem <> 0 Then
140:                    blnApplySignature = True
150:                End If
160:            Case enActionType.PdfAppend
170:                If objGlobalSettings.intSecurityPdfAppended <> 0 Then
180:                    blnApplyPassword = True
190:                End If
200:                If objGlobalSettings.intSignaturePdfAppended <> 0 Then
210:                    blnApplySignature = True
220:                End If
230:            Case enActionType.PdfEmail
240:                If objGlobalSettings.intSecurityPdfEmailed <> 0 Then
250:                    blnApplyPassword = True
260:                End If
270:                If objGlobalSettings.intSignaturePdfEmailed <> 0 Then
280:                    blnApplySignature = True
290:                End If
300:            Case enActionType.PdfAutomation
310:                If objGlobalSettings.intSecurityAutoPdf <> 0 Then
320:                    blnApplyPassword = True
330:                End If
340:                If objGlobalSettings.intSignatureAutoPdf <> 0 Then
350:                    blnApplySignature = True
360:                End If
370:            Case Else
            End Select
        Else
            ' Skipping the check enables both kinds of protection, but each still needs the
            ' passwords or certificate tested below.
            blnApplyPassword = True
            ' A signature still requires a signature path and password in the global settings.
            blnApplySignature = True
        End If


400:    If PDFSecurity.blnOpenPassword Then
410:        If PDFSecurity.strOpenPassword <> "" Then
430:            blnCheckOpenPassword = True
440:        End If
450:    End If

        'Check Permissions Password
460:    If PDFSecurity.blnPermissionsPassword Then
470:        If PDFSecurity.strPermissionsPassword <> "" Then
480:            blnCheckOpenPassword = True
510:        End If
520:    End If

530:    If Trim(objGlobalSettings.strSignaturePath) <> "" And Trim(objGlobalSettings.strSignaturePassword) <> "" Then
540:        blnApplyAutoSignature = True
550:    End If

560:    blnCheckOpenPassword = blnCheckOpenPassword And blnApplyPassword
570:    blnApplyAutoSignature = blnApplyAutoSignature And blnApplySignature
        ' For example, with an open password set but the security setting for the action at 0,
        ' this is False. SetSecurityPasswords is then skipped and the function returns False.
        Dim blnAnyProtectionToApply As Boolean
580:    blnAnyProtectionToApply = blnCheckOpenPassword Or blnApplyAutoSignature

590:    If blnCheckOpenPassword Or blnApplyAutoSignature Then
600:        SetSecurityPasswords(originalPdfDoc, strOutputPDF, PDFSecurity, blnCheckOpenPassword, blnApplyAutoSignature, SuccessPassword)
610:    End If

630:    ApplyPasswordSelectPdf = blnAnyProtectionToApply

        ' Keeps the normal return out of the handler.
        Exit Function

' The handler reports, and the result remains False.
err_Renamed:
650:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.ApplyPasswordSelectPdf")
    End Function

    ''' <summary>
    ''' Opens the document through the PdfSecurityManager overload that takes a PdfDocument. When
    ''' that returns False, nothing is saved. Otherwise it sets encryption and permissions if
    ''' requested and attempts a signature, then saves to outputPdf. A failed signature sets
    ''' sendMessage and pauses for two seconds. If encryption was also requested, the file is still
    ''' saved encrypted but unsigned. If it was not, the manager is closed and nothing is written.
    ''' </summary>
    Public Sub SetSecurityPasswords(originalPdfDoc As SelectPdf.PdfDocument, outputPdf As String, PDFSecurity As cSecurity, blnApplyPassword As Boolean, blnApplySignature As Boolean, Optional ByRef SuccessPassword As String = "", Optional ByRef sendMessage As String = "")
10:     On Error GoTo err_Renamed

30:     Dim doc As SelectPdf.PdfSecurityManager = New SelectPdf.PdfSecurityManager
40:     If Not TryPasswordProtectedPDF_SelectPdf(doc, originalPdfDoc, SuccessPassword) Then

        Else

50:         If blnApplyPassword Then
60:             If objGlobalSettings.intApplyAdvancedEncryptionSettings <> 0 Then
70:                 doc.EncryptionAlgorithm = CType(objGlobalSettings.intEncryptionAlgorithm, SelectPdf.PdfEncryptionAlgorithm)
80:                 doc.EncryptionKeySize = SelectPdf.PdfEncryptionKeySize.Bit256
90:             End If

100:            doc.OwnerPassword = PDFSecurity.strPermissionsPassword
110:            doc.UserPassword = If(PDFSecurity.blnOpenPassword, PDFSecurity.strOpenPassword, "")
120:            doc.CanAssembleDocument = PDFSecurity.blnAllowAssembly
130:            doc.CanCopyContent = PDFSecurity.blnAllowCopy
140:            doc.CanEditAnnotations = PDFSecurity.blnAllowAnnotation
150:            doc.CanEditContent = PDFSecurity.blnAllowChanges
160:            doc.CanFillFields = PDFSecurity.blnAllowFormFilling
170:            doc.CanPrint = PDFSecurity.blnAllowPrinting
180:            doc.CanFullQualityPrint = PDFSecurity.blnAllowQualityPrint
190:            doc.CanAccessibilityCopyContent = PDFSecurity.blnAllowAccessibility
200:        End If

210:        If blnApplySignature Then
220:            If My.Computer.FileSystem.FileExists(Trim(objGlobalSettings.strSignaturePath)) Then
230:                On Error Resume Next

240:                doc.Sign(Trim(objGlobalSettings.strSignaturePath), Trim(objGlobalSettings.strSignaturePassword))
250:                If Err.Number <> 0 Then
260:                    sendMessage = "Could not sign pdf document. Most likely a wrong password/private key."
270:                    Thread.Sleep(2000)
280:                    Err.Clear()

290:                    If blnApplyPassword = False Then
                            ' With no encryption to apply, a failed signature leaves no reason to
                            ' save, so the output file is not created.
                            doc.Close()
                            ' Leaving here means that no file is saved.
                            Exit Sub
                        End If
300:                End If
310:            End If
320:        End If

            ' Restores normal error handling after the Resume Next around Sign, so a failure of
            ' Save or Close reaches the handler.
            On Error GoTo err_Renamed
330:        doc.Save(outputPdf)
340:        doc.Close()
        End If

350:    doc = Nothing
360:    Exit Sub

' Any error that reaches the handler is reported, and the file may not have been written.
err_Renamed:
370:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.SetSecurityPasswords")
    End Sub


    ''' <summary>
    ''' Loads an in-memory PdfDocument into a PdfSecurityManager. The result is True only when the
    ''' first Load, without a password, raises no error. On a password error with a non-empty
    ''' CorrectPassword, Load is called again with it, but that outcome does not change the result.
    ''' CorrectPassword is passed ByVal here, so no password goes back to the caller.
    ''' </summary>
    Public Function TryPasswordProtectedPDF_SelectPdf(ByRef pdfObject As SelectPdf.PdfSecurityManager, objDocument As SelectPdf.PdfDocument, Optional CorrectPassword As String = "") As Boolean
10:     On Error GoTo err_Renamed

        ' Becomes True in exactly one place, after the first Load succeeds.
        Dim blnPasswordCorrect As Boolean
20:     blnPasswordCorrect = False
        ' Used only for the second Load and never returned.
        Dim strCorrectPassword As String
30:     strCorrectPassword = CorrectPassword


50:     On Error Resume Next

60:     pdfObject.Load(objDocument)

70:     If Err.Number = 5 Then
80:         If CheckIfPasswordIncorrect(Err.Description) Then
                'wrong password has to be entered again

90:             If strCorrectPassword <> "" Then

100:                Err.Clear()
110:                On Error Resume Next

120:                pdfObject.Load(objDocument, strCorrectPassword)

230:            End If
450:        Else
480:        End If

490:    Else
500:        If Err.Number = 0 Then
510:            blnPasswordCorrect = True
520:        Else
530:            Err.Clear()
540:        End If
550:    End If


570:    TryPasswordProtectedPDF_SelectPdf = blnPasswordCorrect


        ' Keeps the normal return out of the handler.
        Exit Function

' Reports as TryPasswordProtectedPDF_Security, the same name as the file-path overload below.
err_Renamed:
590:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.TryPasswordProtectedPDF_Security")
    End Function
    ''' <summary>
    ''' File-path version for PdfSecurityManager. It always tries without a password first. If that
    ''' fails with a password error and CorrectPassword is set, it tries that password, and success
    ''' jumps straight to the result. Any other outcome falls through to preAskPassword, which runs
    ''' the two-prompt InputBox sequence. A first error that is not a password error fills
    ''' sendMessage instead of prompting.
    ''' </summary>
    Public Function TryPasswordProtectedPDF_SelectPdf(ByRef pdfObject As SelectPdf.PdfSecurityManager, restrictedPdf As String, Optional ByRef CorrectPassword As String = "", Optional ByRef sendMessage As String = "") As Boolean
10:     On Error GoTo err_Renamed

        ' Stays False on the missing-file exit and when the handler runs.
        Dim blnPasswordCorrect As Boolean
20:     blnPasswordCorrect = False
        ' Seeds the retry with the caller's stored password before any prompt.
        Dim strCorrectPassword As String
30:     strCorrectPassword = CorrectPassword

40:     If Not My.Computer.FileSystem.FileExists(restrictedPdf) Then
            ' A missing file returns False without prompting.
            Exit Function
        End If


50:     On Error Resume Next

60:     pdfObject.Load(restrictedPdf)

70:     If Err.Number = 5 Then
80:         If CheckIfPasswordIncorrect(Err.Description) Then
                'wrong password has to be entered again

90:             If strCorrectPassword <> "" Then

100:                Err.Clear()
110:                On Error Resume Next

120:                pdfObject.Load(restrictedPdf, strCorrectPassword)

130:                If Err.Number = 0 Then
140:                    blnPasswordCorrect = True
150:                    GoTo Jumper
160:                Else
170:                    If Err.Number = 5 Then
180:                        If CheckIfPasswordIncorrect(Err.Description) Then
190:                            GoTo preAskPassword
200:                        End If
210:                    End If
220:                End If
230:            End If
' Reached by falling through as well as by GoTo: with no stored password, or when the stored one
' failed for any reason, the user is prompted.
preAskPassword:
240:            strCorrectPassword = InputBox("The file '" & mPDF.GetPdfNameWithoutTMP(restrictedPdf) & "' requires a password.")
250:            If strCorrectPassword <> "" Then
260:                On Error Resume Next
270:                pdfObject.Load(restrictedPdf, strCorrectPassword)
280:                If Err.Number = 5 Then
290:                    strCorrectPassword = InputBox("The password is not valid. Please enter again.")
300:                    If strCorrectPassword <> "" Then
310:                        On Error Resume Next
320:                        pdfObject.Load(restrictedPdf, strCorrectPassword)
330:                        If Err.Number = 0 Then
340:                            blnPasswordCorrect = True
350:                        Else
360:                            MsgBox("Invalid Password." & vbCrLf & vbCrLf & "The action you had initiated cannot be executed to the '" & mPDF.GetPdfNameWithoutTMP(restrictedPdf) & "' file.", vbExclamation)
370:                        End If
380:                    End If
390:                Else
400:                    If Err.Number = 0 Then
410:                        blnPasswordCorrect = True
420:                    End If
430:                End If
440:            End If

450:        Else
460:            blnPasswordCorrect = False
                ' Set only when the first, password-less Load fails with an error that
                ' CheckIfPasswordIncorrect rejects.
                sendMessage = mFileHandling.fncGetFileName(restrictedPdf) & " appears to be an invalid PDF"
480:        End If
490:    Else
500:        If Err.Number = 0 Then
510:            blnPasswordCorrect = True
520:        Else
530:            Err.Clear()
540:        End If
550:    End If
560:    CorrectPassword = strCorrectPassword
' The jump from a successful stored password lands here and skips the write-back, which is
' harmless because CorrectPassword already holds that password.
Jumper:
570:    TryPasswordProtectedPDF_SelectPdf = blnPasswordCorrect

        ' Keeps the normal return out of the handler.
        Exit Function

' After a reported error, the function returns False.
err_Renamed:
590:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.TryPasswordProtectedPDF_Security")
    End Function
    ''' <summary>
    ''' Translates a page-size list index into a SelectPdf page size. The index order 0 to 9 is A4,
    ''' Ledger, A3, A1, A2, A5, Executive, Legal, Letter, A0, and any other index falls back to A4.
    ''' </summary>
    Public Function GetSelectPdfPageSizeFromComboBox(intPageSize As Integer) As SelectPdf.PdfPageSize
        On Error GoTo err_Renamed

        ' Every index is assigned a value, because Case Else supplies A4.
        Dim SelectPdfPageSize As SelectPdf.PdfPageSize

20:     Select Case intPageSize
            ' Index 0 and every value outside 0 to 9 both give A4.
            Case 0
30:             SelectPdfPageSize = SelectPdf.PdfPageSize.A4
60:         Case 1
70:             SelectPdfPageSize = SelectPdf.PdfPageSize.Ledger
80:         Case 2
90:             SelectPdfPageSize = SelectPdf.PdfPageSize.A3
120:        Case 3
130:            SelectPdfPageSize = SelectPdf.PdfPageSize.A1
140:        Case 4
150:            SelectPdfPageSize = SelectPdf.PdfPageSize.A2
160:        Case 5
170:            SelectPdfPageSize = SelectPdf.PdfPageSize.A5
180:        Case 6
190:            SelectPdfPageSize = SelectPdf.PdfPageSize.Executive
200:        Case 7
210:            SelectPdfPageSize = SelectPdf.PdfPageSize.Legal
220:        Case 8
230:            SelectPdfPageSize = SelectPdf.PdfPageSize.Letter
240:        Case 9
250:            SelectPdfPageSize = SelectPdf.PdfPageSize.A0
260:        Case Else
270:            SelectPdfPageSize = SelectPdf.PdfPageSize.A4
280:    End Select

        ' Assigned outside the Select, so the result is always one of the listed sizes.
        GetSelectPdfPageSizeFromComboBox = SelectPdfPageSize


        ' Keeps the return out of the handler.
        Exit Function

' After a reported error, the result is the enum's default value.
err_Renamed:
310:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.GetSelectPdfPageSizeFromComboBox")
    End Function

    ''' <summary>
    ''' PdfToText version of the file-path opener. It tries the stored password or none, then uses
    ''' up to two InputBox prompts, and a second failure shows a message box. A cancelled prompt
    ''' leaves False and returns "" through CorrectPassword. A failure that is not a password error
    ''' fills sendMessage.
    ''' </summary>
    Public Function TryPasswordProtectedPDF_SelectPdf(ByRef pdfObject As SelectPdf.PdfToText, restrictedPdf As String, Optional ByRef CorrectPassword As String = "", Optional ByRef sendMessage As String = "") As Boolean
10:     On Error GoTo err_Renamed

        ' Set to True only by a Load that ends with Err.Number 0.
        Dim blnPasswordCorrect As Boolean
20:     blnPasswordCorrect = False
        ' Written back to CorrectPassword at the end, so the caller can reuse a password once it
        ' has worked.
        Dim strCorrectPassword As String
30:     strCorrectPassword = CorrectPassword

40:     If Not My.Computer.FileSystem.FileExists(restrictedPdf) Then
            ' A missing file returns False and leaves the ByRef arguments unchanged.
            Exit Function
        End If

50:     On Error Resume Next
        ' Tries the stored password directly, so a password remembered from an earlier open avoids
        ' a prompt.
        If strCorrectPassword = "" Then
60:         pdfObject.Load(restrictedPdf)
        Else
601:        pdfObject.Load(restrictedPdf, strCorrectPassword)
        End If

70:     If Err.Number = 5 Then
80:         If mSelectPdf.CheckIfPasswordIncorrect(Err.Description) Then
                'wrong password has to be entered again
90:             strCorrectPassword = InputBox("The file '" & mPDF.GetPdfNameWithoutTMP(restrictedPdf) & "' requires a password.")
100:            If strCorrectPassword <> "" Then
110:                On Error Resume Next
120:                pdfObject.Load(restrictedPdf, strCorrectPassword)
130:                If Err.Number = 5 Then
140:                    strCorrectPassword = InputBox("The password is not valid. Please enter again.")
150:                    If strCorrectPassword <> "" Then
160:                        On Error Resume Next
170:                        pdfObject.Load(restrictedPdf, strCorrectPassword)
180:                        If Err.Number = 0 Then
190:                            blnPasswordCorrect = True
                            Else
                                ' Shown after the second typed password fails, and the result
                                ' stays False.
                                MsgBox("Invalid Password." & vbCrLf & vbCrLf & "The action you had initiated cannot be executed to the '" & mPDF.GetPdfNameWithoutTMP(restrictedPdf) & "' file.", vbExclamation)
200:                        End If
210:                    End If
220:                Else
230:                    If Err.Number = 0 Then
240:                        blnPasswordCorrect = True
250:                    End If
260:                End If
270:            End If

280:        Else
290:            blnPasswordCorrect = False
                ' The file name comes from mFileHandling.fncGetFileName, so the message names the
                ' file that failed.
                sendMessage = mFileHandling.fncGetFileName(restrictedPdf) & " appears to be an invalid PDF"
310:        End If
320:    Else
330:        If Err.Number = 0 Then
340:            blnPasswordCorrect = True
350:        Else
360:            Err.Clear()
370:        End If
380:    End If

        ' Also runs after a cancel, handing "" back.
        CorrectPassword = strCorrectPassword
390:    TryPasswordProtectedPDF_SelectPdf = blnPasswordCorrect

        ' Keeps the normal return out of the handler.
        Exit Function

' The handler reports under the same name as the PdfDocument opener.
err_Renamed:
410:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.TryPasswordProtectedPDF_SelectPdf")

    End Function

    ''' <summary>
    ''' Exports text or HTML from a loaded PdfToText, using the original layout with clipping. In
    ''' per-page mode it writes one file per page from StartPageNumber to EndPageNumber, and an
    ''' EndPageNumber of 0 means the last page. Each file is named after the source with " - N" and
    ''' .txt or .htm, so the Report.pdf page 3 file is "Report - 3.txt". In single-file mode, one
    ''' file covers the range, and its name passes through GetFileNamePathWithoutOverwriting.
    ''' Per-page names do not go through that call.
    ''' </summary>
    Public Function SavePdfAsTextFile(pdfToText As SelectPdf.PdfToText, sourcePdf As String, strOutputFolder As String, blnHtml As Boolean, blnSingleFile As Boolean, StartPageNumber As Integer, EndPageNumber As Integer) As Boolean
10:     On Error GoTo err_Renamed
        ' Used only by single-file mode, and its name is adjusted to avoid an existing file.
        Dim strOutputFile As String
20:     strOutputFile = ""
        ' Becomes True only after every save has run.
        Dim blnComplete As Boolean
30:     blnComplete = False
        ' The original layout setting and ClipText are set before any save, so both modes export
        ' with the same layout.
        Dim imgLayoutFlags As SelectPdf.TextLayout
40:     imgLayoutFlags = SelectPdf.TextLayout.Original
50:     pdfToText.Layout = imgLayoutFlags
60:     pdfToText.ClipText = True
70:     If blnSingleFile = False Then
            ' Rebuilt for each page, so every page gets its own file in the output folder.
            Dim strTextFile As String
80:         strTextFile = ""
            ' Runs from StartPageNumber to the resolved end page inclusive, and the loop body does
            ' not run when the start is after the end.
            Dim intaddPage As Integer
            ' The end page defaults to the page count, and a non-zero EndPageNumber replaces it.
            Dim intEndPage As Integer
90:         intEndPage = pdfToText.GetPageCount
100:        If EndPageNumber = 0 Then
110:            intEndPage = pdfToText.GetPageCount
120:        Else
130:            intEndPage = EndPageNumber
140:        End If

150:        For intaddPage = StartPageNumber To intEndPage
160:            pdfToText.StartPageNumber = intaddPage
170:            pdfToText.EndPageNumber = intaddPage
180:            If blnHtml = False Then
190:                strTextFile = fncClearEndSlash(strOutputFolder) & "\" & mFileHandling.GetFileNameWithoutExtension(sourcePdf) & " - " & intaddPage & ".txt"
200:                pdfToText.SaveText(strTextFile)
210:            Else
220:                strTextFile = fncClearEndSlash(strOutputFolder) & "\" & mFileHandling.GetFileNameWithoutExtension(sourcePdf) & " - " & intaddPage & ".htm"
230:                pdfToText.SaveHtml(strTextFile)
240:            End If
250:        Next
260:    Else
270:        If blnHtml = False Then
280:            strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & mFileHandling.GetFileNameWithoutExtension(sourcePdf) & ".txt"
290:        Else
300:            strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & mFileHandling.GetFileNameWithoutExtension(sourcePdf) & ".htm"
310:        End If
320:        strOutputFile = mFileHandling.GetFileNamePathWithoutOverwriting(strOutputFile)
330:        pdfToText.StartPageNumber = StartPageNumber
340:        pdfToText.EndPageNumber = EndPageNumber
350:        If blnHtml = False Then
360:            pdfToText.SaveText(strOutputFile)
370:        Else
380:            pdfToText.SaveHtml(strOutputFile)
390:        End If
400:    End If

410:    blnComplete = True
420:    SavePdfAsTextFile = blnComplete
        ' Keeps the result out of the handler.
        Exit Function

' After a reported error, the function returns False, and any pages written before the error
' remain on disk.
err_Renamed:
440:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.SavePdfAsTextFile")
    End Function
    ''' <summary>
    ''' Exports one page range into a single file named after StartPageNumber, for example "Report -
    ''' 2.htm" for pages 2 to 5. No check against overwriting is made, and EndPageNumber goes to the
    ''' library unchanged.
    ''' </summary>
    Public Function SavePdfAsTextFile(ByRef pdfToText As SelectPdf.PdfToText, sourcePdf As String, strOutputFolder As String, blnHtml As Boolean, StartPageNumber As Integer, EndPageNumber As Integer) As Boolean
10:     On Error GoTo err_Renamed

        ' True only once SaveText or SaveHtml has returned without error.
        Dim blnComplete As Boolean
50:     blnComplete = False
        ' Same layout and clipping settings as the other export routines, so the output matches
        ' theirs.
        Dim imgLayoutFlags As SelectPdf.TextLayout
60:     imgLayoutFlags = SelectPdf.TextLayout.Original
70:     pdfToText.Layout = imgLayoutFlags
80:     pdfToText.ClipText = True

        ' Built from the folder, the source name and the start page.
        Dim strOutputFile As String
90:     strOutputFile = ""
100:    pdfToText.StartPageNumber = StartPageNumber
110:    pdfToText.EndPageNumber = EndPageNumber
120:    If blnHtml = False Then
130:        strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & mFileHandling.GetFileNameWithoutExtension(sourcePdf) & " - " & StartPageNumber & ".txt"
140:        pdfToText.SaveText(strOutputFile)
150:    Else
160:        strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & mFileHandling.GetFileNameWithoutExtension(sourcePdf) & " - " & StartPageNumber & ".htm"
170:        pdfToText.SaveHtml(strOutputFile)
180:    End If
190:    blnComplete = True
210:    SavePdfAsTextFile = blnComplete
        ' Keeps the result out of the handler.
        Exit Function

' The handler reports under the same name as the other SavePdfAsTextFile overload.
err_Renamed:
230:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.SavePdfAsTextFile")
    End Function

    ''' <summary>
    ''' Saves to the exact path given, using the page range already set on pdfToText. Only the
    ''' layout and clipping are set here.
    ''' </summary>
    Public Function SavePdfAsTextHtmlFile(ByRef pdfToText As SelectPdf.PdfToText, strOutputFile As String, blnHtml As Boolean) As Boolean
10:     On Error GoTo err_Renamed
        ' True only once the save has completed.
        Dim blnComplete As Boolean
50:     blnComplete = False
        ' Overrides any layout the caller set, so the output always uses the original layout.
        Dim imgLayoutFlags As SelectPdf.TextLayout
60:     imgLayoutFlags = SelectPdf.TextLayout.Original
70:     pdfToText.Layout = imgLayoutFlags
80:     pdfToText.ClipText = True


120:    If blnHtml = False Then
140:        pdfToText.SaveText(strOutputFile)
150:    Else
170:        pdfToText.SaveHtml(strOutputFile)
180:    End If
190:    blnComplete = True
210:    SavePdfAsTextHtmlFile = blnComplete
        ' Keeps the result out of the handler.
        Exit Function

' After a reported error, the function returns False.
err_Renamed:
230:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.SavePdfAsTextHtmlFile")
    End Function
    ''' <summary>
    ''' PdfPortfolioManager version of the file-path opener. It tries the stored password or none,
    ''' then uses up to two InputBox prompts, and a second failure shows a message box. A
    ''' non-password failure fills sendMessage, and the last password tried is written back,
    ''' including "" after a cancel.
    ''' </summary>
    Public Function TryPasswordProtectedPDF_SelectPdf(ByRef pdfObject As SelectPdf.PdfPortfolioManager, restrictedPdf As String, Optional ByRef CorrectPassword As String = "", Optional ByRef sendMessage As String = "") As Boolean
10:     On Error GoTo err_Renamed

        ' Remains False on a missing file and when the error handler runs.
        Dim blnPasswordCorrect As Boolean
20:     blnPasswordCorrect = False
        ' Local copy, written back to CorrectPassword once at the end.
        Dim strCorrectPassword As String
30:     strCorrectPassword = CorrectPassword

40:     If Not My.Computer.FileSystem.FileExists(restrictedPdf) Then
            ' A missing path returns False with no prompt or message.
            Exit Function
        End If

50:     On Error Resume Next
        ' Skips a prompt when the caller already has a password.
        If strCorrectPassword = "" Then
60:         pdfObject.Load(restrictedPdf)
        Else
601:        pdfObject.Load(restrictedPdf, strCorrectPassword)
        End If

70:     If Err.Number = 5 Then
80:         If mSelectPdf.CheckIfPasswordIncorrect(Err.Description) Then
                'wrong password has to be entered again
90:             strCorrectPassword = InputBox("The file '" & GetPdfNameWithoutTMP(restrictedPdf) & "' requires a password.")
100:            If strCorrectPassword <> "" Then
110:                On Error Resume Next
120:                pdfObject.Load(restrictedPdf, strCorrectPassword)
130:                If Err.Number = 5 Then
140:                    strCorrectPassword = InputBox("The password is not valid. Please enter again.")
150:                    If strCorrectPassword <> "" Then
160:                        On Error Resume Next
170:                        pdfObject.Load(restrictedPdf, strCorrectPassword)
180:                        If Err.Number = 0 Then
190:                            blnPasswordCorrect = True
                            Else
                                ' Reached after both typed passwords fail, and the result stays
                                ' False.
                                MsgBox("Invalid Password." & vbCrLf & vbCrLf & "The action you had initiated cannot be executed to the '" & GetPdfNameWithoutTMP(restrictedPdf) & "' file.", vbExclamation)
200:                        End If
210:                    End If
220:                Else
230:                    If Err.Number = 0 Then
240:                        blnPasswordCorrect = True
250:                    End If
260:                End If
270:            End If

280:        Else
290:            blnPasswordCorrect = False
                ' Set for failures that CheckIfPasswordIncorrect does not treat as a password
                ' problem.
                sendMessage = mFileHandling.fncGetFileName(restrictedPdf) & " appears to be an invalid PDF"
310:        End If
320:    Else
330:        If Err.Number = 0 Then
340:            blnPasswordCorrect = True
350:        Else
360:            Err.Clear()
370:        End If
380:    End If

        ' Runs on every path that reaches the end, so a cancel returns "".
        CorrectPassword = strCorrectPassword
390:    TryPasswordProtectedPDF_SelectPdf = blnPasswordCorrect

        ' Keeps the result out of the handler.
        Exit Function

' The handler reports as TryPasswordProtectedPDF_Portfolio, and the function returns False.
err_Renamed:
410:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mSelectPdf.TryPasswordProtectedPDF_Portfolio")
    End Function
End Module
