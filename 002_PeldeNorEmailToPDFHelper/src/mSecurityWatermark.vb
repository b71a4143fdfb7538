Public Module mSecurityWatermark

#Region "Initialise"

    'Constants table
    Public Const CONST_WATERMARK_TEMPLATE_EXTENSION As String = ".wprofile"
    Public Const CONST_SECURITY_TEMPLATE_EXTENSION As String = ".sprofile"
    Public Const CONST_BATES_TEMPLATE_EXTENSION As String = ".bprofile"

#End Region

    Public Enum enWatermarkType
        None = 0
        Image = 1
        Text = 2
    End Enum

    ''' <summary>
    ''' Values 0 to 2 are the top row and 3 to 5 the bottom row, each running left to right.
    ''' </summary>
    Public Enum enBatesPlacement
        TopLeft = 0
        TopCenter = 1
        TopRight = 2
        BottomLeft = 3
        BottomCenter = 4
        BottomRight = 5
    End Enum

    ''' <summary>
    ''' A watermark profile (.wprofile). Each line of watermarkText is one line of the stamp.
    ''' </summary>
    Public Structure sPDFWatermark
        Public Property WatermarkType As enWatermarkType
        Public Property WatermarkImagePath As String
        Public Property watermarkText As String()
        Public Property Font As SelectPdf.PdfStandardFont
        Public Property watermarkFontSize As Single
        Public Property watermarkFontColor As Color
        Public Property watermarkFontOpacity As Single
    End Structure

    ''' <summary>
    ''' A security profile (.sprofile): the open and permissions passwords and what the reader may
    ''' do.
    ''' </summary>
    Public Structure sPDFSecurity
        Public Property blnOpenPassword As Boolean
        Public Property strOpenPassword As String
        Public Property blnPermissionsPassword As Boolean
        Public Property strPermissionsPassword As String
        Public Property blnAllowAssembly As Boolean
        Public Property blnAllowCopy As Boolean
        Public Property blnAllowAnnotation As Boolean
        Public Property blnAllowChanges As Boolean
        Public Property blnAllowFormFilling As Boolean
        Public Property blnAllowPrinting As Boolean
        Public Property blnAllowQualityPrint As Boolean
        Public Property blnAllowAccessibility As Boolean
    End Structure

    ''' <summary>
    ''' A Bates numbering profile (.bprofile): prefix, a number of batesDigits digits counted on from
    ''' batesStartAt, and suffix.
    ''' </summary>
    Public Structure sPDFBates
        Public Property BatesTemplateName As String
        Public Property FontName As String
        Public Property batesFontSize As Single
        Public Property batesFontColor As Color
        Public Property batesPlacement As enBatesPlacement
        Public Property batesPrefix As String
        Public Property batesDigits As Integer
        Public Property batesStartAt As Integer
        Public Property batesSuffix As String
    End Structure

    ''' <summary>
    ''' Returns user common watermark templates folder
    ''' </summary>
    ''' <returns></returns>
    Public Function GetTemplatesFolder() As String
        Dim strWatermarkFolder As String = ""

        On Error GoTo ProcErr
        ' This replaces the GoTo handler above, so failures to create either folder are skipped
        ' and the path is still returned.
        On Error Resume Next

        'Build common data folder
        strWatermarkFolder = fNZ(My.Computer.FileSystem.SpecialDirectories.MyDocuments, VariantType.Char)
        ' With no Documents folder the function returns Nothing.
        If strWatermarkFolder = "" Then Exit Function
        strWatermarkFolder = fncClearEndSlash(strWatermarkFolder) & "\PeldeNor Email to PDF\"

        'Check if folder exists
        Err.Clear()
        If My.Computer.FileSystem.DirectoryExists(strWatermarkFolder) = False Then
            My.Computer.FileSystem.CreateDirectory(strWatermarkFolder)
        End If

        ' The returned path ends with a backslash, so a file name and one of the profile
        ' extensions can be appended directly.
        strWatermarkFolder &= "Profiles\"
        If My.Computer.FileSystem.DirectoryExists(strWatermarkFolder) = False Then
            My.Computer.FileSystem.CreateDirectory(strWatermarkFolder)
        End If

        'Return value
        Return fNZ(strWatermarkFolder, VariantType.Char)

ProcExit:
        Exit Function

ProcErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mGlobal.GetTemplatesFolder")
        Resume ProcExit
    End Function

    Public Function LoadTemplateWatermark(ByVal strTemplatePath As String) As sPDFWatermark
        Return LoadTemplate(Of sPDFWatermark)(strTemplatePath)
    End Function

    Public Function LoadTemplateSecurity(ByVal strTemplatePath As String) As sPDFSecurity
        Return LoadTemplate(Of sPDFSecurity)(strTemplatePath)
    End Function

    ''' <summary>
    ''' The template's name is the file's name, under which its counter is kept.
    ''' </summary>
    Public Function LoadTemplateBates(ByVal strTemplatePath As String) As sPDFBates
        Dim PDFBates As sPDFBates = LoadTemplate(Of sPDFBates)(strTemplatePath)
        PDFBates.BatesTemplateName = mFileHandling.GetFileNameWithoutExtension(strTemplatePath)
        Return PDFBates
    End Function

    ''' <summary>
    ''' A profile file holds one "name=value" line per field, in invariant form; each line of an
    ''' array field is a line of its own. A missing file gives the empty profile.
    ''' </summary>
    Private Function LoadTemplate(Of T As Structure)(ByVal strTemplatePath As String) As T
        ' Held as ValueType, not Object: VB passes a boxed value held as Object by copy, and the
        ' fields would be set on the copy.
        Dim objTemplate As ValueType = New T
        Dim dicArrays As New Dictionary(Of Reflection.PropertyInfo, List(Of String))
        If Not My.Computer.FileSystem.FileExists(strTemplatePath) Then Return CType(objTemplate, T)
        For Each strLine As String In IO.File.ReadAllLines(strTemplatePath)
            Dim objProperty As Reflection.PropertyInfo = GetType(T).GetProperty(GetContentBeforePhrase(strLine, "="))
            If objProperty Is Nothing Then Continue For
            Dim strValue As String = Mid(strLine, InStr(strLine, "=") + 1)
            If objProperty.PropertyType.IsArray Then
                If Not dicArrays.ContainsKey(objProperty) Then dicArrays.Add(objProperty, New List(Of String))
                dicArrays(objProperty).Add(strValue)
            Else
                objProperty.SetValue(objTemplate, ComponentModel.TypeDescriptor.GetConverter(objProperty.PropertyType).ConvertFromInvariantString(strValue))
            End If
        Next
        For Each objArray As KeyValuePair(Of Reflection.PropertyInfo, List(Of String)) In dicArrays
            objArray.Key.SetValue(objTemplate, objArray.Value.ToArray)
        Next
        Return CType(objTemplate, T)
    End Function

    ''' <summary>
    ''' Writes a watermark, security or Bates profile in the form LoadTemplate reads.
    ''' </summary>
    Public Sub SaveTemplate(ByVal strTemplatePath As String, ByVal objTemplate As Object)
        Dim strLines As New List(Of String)
        For Each objProperty As Reflection.PropertyInfo In objTemplate.GetType.GetProperties
            Dim objValue As Object = objProperty.GetValue(objTemplate)
            If objValue Is Nothing Then Continue For
            If objProperty.PropertyType.IsArray Then
                For Each strValue As String In CType(objValue, String())
                    strLines.Add(objProperty.Name & "=" & strValue)
                Next
            ElseIf objProperty.PropertyType.IsEnum Then
                ' By number, which an unset choice (0 where no member has it) has too.
                strLines.Add(objProperty.Name & "=" & CInt(objValue))
            Else
                strLines.Add(objProperty.Name & "=" & ComponentModel.TypeDescriptor.GetConverter(objProperty.PropertyType).ConvertToInvariantString(objValue))
            End If
        Next
        IO.File.WriteAllLines(strTemplatePath, strLines)
    End Sub

    ''' <summary>
    ''' The standard PDF font of a font name (COURIER, HELVETICA, TIMES ROMAN) in the style asked;
    ''' any other name gives Helvetica.
    ''' </summary>
    Public Function GetFontObject(ByVal fontname As String, ByVal blnBold As Boolean, ByVal blnItalics As Boolean) As SelectPdf.PdfStandardFont
        Dim intStyle As Integer = If(blnBold, 1, 0) + If(blnItalics, 2, 0)
        Select Case UCase(fontname)
            Case "COURIER"
                Return {SelectPdf.PdfStandardFont.Courier, SelectPdf.PdfStandardFont.CourierBold, SelectPdf.PdfStandardFont.CourierOblique, SelectPdf.PdfStandardFont.CourierBoldOblique}(intStyle)
            Case "TIMES ROMAN"
                Return {SelectPdf.PdfStandardFont.TimesRoman, SelectPdf.PdfStandardFont.TimesBold, SelectPdf.PdfStandardFont.TimesItalic, SelectPdf.PdfStandardFont.TimesBoldItalic}(intStyle)
            Case Else
                Return {SelectPdf.PdfStandardFont.Helvetica, SelectPdf.PdfStandardFont.HelveticaBold, SelectPdf.PdfStandardFont.HelveticaOblique, SelectPdf.PdfStandardFont.HelveticaBoldOblique}(intStyle)
        End Select
    End Function

End Module
