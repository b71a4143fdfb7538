''' <summary>
''' Multi-page TIFF files: counting, splitting into one file per page and joining. Files are read
''' and written through streams, so that paths with "\" work under Mono, whose GDI+ opens files
''' by their name as given.
''' </summary>
Public Module mTIFF

    ''' <summary>
    ''' True when the TIFF has more than one page; intPages receives the page count.
    ''' </summary>
    Public Function IsTIFFMultiPage(ByVal strFile As String, ByRef intPages As Integer) As Boolean
        On Error GoTo L0
        Using objStream As IO.Stream = IO.File.OpenRead(strFile), objImage As Image = Image.FromStream(objStream)
            intPages = objImage.GetFrameCount(FrameDimension.Page)
        End Using
        Return intPages > 1
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mTIFF.IsTIFFMultiPage")
        Return False
    End Function

    ''' <summary>
    ''' Writes each page of the TIFF to strOutputFolder as "name_001.tif", "name_002.tif"...
    ''' </summary>
    Public Sub SplitMultiTIFF(ByVal strFile As String, ByVal strOutputFolder As String)
        On Error GoTo L0
        If Not My.Computer.FileSystem.DirectoryExists(strOutputFolder) Then My.Computer.FileSystem.CreateDirectory(strOutputFolder)
        Using objStream As IO.Stream = IO.File.OpenRead(strFile), objImage As Image = Image.FromStream(objStream)
            For intPage As Integer = 0 To objImage.GetFrameCount(FrameDimension.Page) - 1
                objImage.SelectActiveFrame(FrameDimension.Page, intPage)
                ' The page is saved from a copy: Mono's GDI+ crashes saving a frame of a loaded TIFF.
                Using objPage As New Bitmap(objImage), objPageStream As IO.Stream = IO.File.Create(fncClearEndSlash(strOutputFolder) & "\" & GetFileNameWithoutExtension(strFile) & "_" & Format(intPage + 1, "000") & ".tif")
                    objPage.Save(objPageStream, ImageFormat.Tiff)
                End Using
            Next
        End Using
        Exit Sub
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mTIFF.SplitMultiTIFF")
    End Sub

    ''' <summary>
    ''' Joins the image files of colFiles, in order, into the multi-page TIFF strOutputFile.
    ''' </summary>
    Public Sub saveImageTIFF(ByVal strOutputFile As String, ByVal colFiles As Collection)
        On Error GoTo L0
        Dim objEncoder As ImageCodecInfo = ImageCodecInfo.GetImageEncoders().First(Function(c) c.FormatID = ImageFormat.Tiff.Guid)
        Dim objParameters As New EncoderParameters(1)
        Dim objFirst As Image = Nothing
        For Each strFile As String In colFiles
            Dim objPage As Image = Image.FromFile(strFile)
            If objFirst Is Nothing Then
                objFirst = objPage
                objParameters.Param(0) = New EncoderParameter(Imaging.Encoder.SaveFlag, EncoderValue.MultiFrame)
                objFirst.Save(strOutputFile, objEncoder, objParameters)
            Else
                objParameters.Param(0) = New EncoderParameter(Imaging.Encoder.SaveFlag, EncoderValue.FrameDimensionPage)
                objFirst.SaveAdd(objPage, objParameters)
                objPage.Dispose()
            End If
        Next
        If objFirst IsNot Nothing Then
            objParameters.Param(0) = New EncoderParameter(Imaging.Encoder.SaveFlag, EncoderValue.Flush)
            objFirst.SaveAdd(objParameters)
            objFirst.Dispose()
        End If
        Exit Sub
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mTIFF.saveImageTIFF")
    End Sub
End Module
