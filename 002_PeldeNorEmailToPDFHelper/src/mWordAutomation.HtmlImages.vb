''' <summary>
''' The email tools' part of mWordAutomation: the name of an output format and the pictures of an
''' HTML page that Word converts.
''' </summary>
Partial Public Module mWordAutomation

    ''' <summary>
    ''' The format's name as the add-in shows it, its extension in capitals: 17 gives "PDF".
    ''' </summary>
    Public Function getDocumentFormatName(ByVal intFormatIndex As Integer) As String
        Return UCase(Mid(GetExtensionFromFormatIndex(intFormatIndex), 2))
    End Function

    ''' <summary>
    ''' Each picture address of the page's img tags with the file it names below strImageDirectory.
    ''' </summary>
    Public Function GetAllImagesUrlsFromHTML(ByVal strHTML As String, ByVal strImageDirectory As String) As Dictionary(Of String, String)
        Dim dicImages As New Dictionary(Of String, String)
        For Each objMatch As Match In Regex.Matches(strHTML, "<img[^>]*\ssrc\s*=\s*[""']([^""']+)[""']", RegexOptions.IgnoreCase)
            Dim strUrl As String = objMatch.Groups(1).Value
            If Not dicImages.ContainsKey(strUrl) Then dicImages.Add(strUrl, fncClearEndSlash(strImageDirectory) & "\" & Uri.UnescapeDataString(strUrl))
        Next
        Return dicImages
    End Function

    ''' <summary>
    ''' True for a picture wider than 600 pixels; intWidth and intHeight get its size.
    ''' </summary>
    Public Function IsImageWiderThan600Pixel(ByVal strImagePath As String, ByRef intWidth As Integer, ByRef intHeight As Integer) As Boolean
        On Error GoTo L0
        Using objImage As Image = Image.FromFile(strImagePath)
            intWidth = objImage.Width
            intHeight = objImage.Height
        End Using
        Return intWidth > 600
L0:
        Return False
    End Function

    ''' <summary>
    ''' The page with the img tags of strUrl sized intWidth by intHeight.
    ''' </summary>
    Public Function UpdateHTMLBodyWith(ByVal strHTML As String, ByVal strUrl As String, ByVal strImagePath As String, ByVal intWidth As Integer, ByVal intHeight As Integer) As String
        Return Regex.Replace(strHTML, "<img([^>]*\ssrc\s*=\s*[""']" & Regex.Escape(strUrl) & "[""'][^>]*)>",
                             Function(objTag As Match) "<img width=""" & intWidth & """ height=""" & intHeight & """" &
                                 Regex.Replace(objTag.Groups(1).Value, "\s(width|height)\s*=\s*(""[^""]*""|'[^']*'|[^\s>]+)", "", RegexOptions.IgnoreCase) & ">",
                             RegexOptions.IgnoreCase)
    End Function
End Module
