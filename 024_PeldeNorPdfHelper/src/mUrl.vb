''' <summary>
''' Each routine opens a web page by handing a fixed address to mFileHandling.ExecuteShell with an
''' empty second argument. Five of them choose among three edition-specific addresses using the
''' shared iAppType value, so that value must be set before they are called. OcrUrl and CompanyUrl
''' ignore iAppType. None returns a value or checks whether the launch worked.
''' </summary>
Public Module mUrl

  Public Sub PurchaseUrl()
    ' The empty starting value is always replaced, because the If, ElseIf and Else branches
    ' together cover every iAppType.
    Dim sLink As String = ""
    ' Any iAppType other than Converter or Editor falls to the studio page, so a new edition
    ' value opens studio links until it gets its own branch.
    If iAppType = AppType.Converter Then
      sLink = "https://www.peldenor.com/pdf-converter-for-windows/purchase/"
    ElseIf iAppType = AppType.Editor Then
      sLink = "https://www.peldenor.com/pdf-editor/purchase/"
    Else
      sLink = "https://www.peldenor.com/pdf-studio/purchase/"
    End If
    mFileHandling.ExecuteShell(sLink, "")
  End Sub

  ''' <summary>
  ''' This uses the same three-way choice as PurchaseUrl, so the same fallthrough to the studio page
  ''' applies.
  ''' </summary>
  Public Sub VideoUrl()
    Dim sLink As String = ""
    If iAppType = AppType.Converter Then
      sLink = "https://www.peldenor.com/pdf-converter-for-windows/video-tutorials/"
    ElseIf iAppType = AppType.Editor Then
      sLink = "https://www.peldenor.com/pdf-editor/video-tutorials/"
    Else
      sLink = "https://www.peldenor.com/pdf-studio/video-tutorials/"
    End If
    mFileHandling.ExecuteShell(sLink, "")
  End Sub

  Public Sub ProductUrl()
    Dim sLink As String = ""
    If iAppType = AppType.Converter Then
      sLink = "https://www.peldenor.com/pdf-converter-for-windows/"
    ElseIf iAppType = AppType.Editor Then
      sLink = "https://www.peldenor.com/pdf-editor/"
    Else
      sLink = "https://www.peldenor.com/pdf-studio/"
    End If
    mFileHandling.ExecuteShell(sLink, "")
  End Sub

  ''' <summary>
  ''' Every edition gets the same page here, since iAppType is not consulted.
  ''' </summary>
  Public Sub OcrUrl()
    mFileHandling.ExecuteShell("https://www.peldenor.com/support/ocr/", "")
  End Sub

  Public Sub CompanyUrl()
    mFileHandling.ExecuteShell("https://www.peldenor.com/", "")
  End Sub

  Public Sub DownloadUrl()
    Dim sLink As String = ""
    If iAppType = AppType.Converter Then
      sLink = "https://www.peldenor.com/pdf-converter-for-windows/download-setup/"
    ElseIf iAppType = AppType.Editor Then
      sLink = "https://www.peldenor.com/pdf-editor/download-setup/"
    Else
      sLink = "https://www.peldenor.com/pdf-studio/download-setup/"
    End If
    mFileHandling.ExecuteShell(sLink, "")
  End Sub

  ''' <summary>
  ''' For Editor and studio, the category segments here differ from the product paths in the other
  ''' routines, so renaming one set does not update the other.
  ''' </summary>
  Public Sub KbUrl()
    Dim sLink As String = ""
    If iAppType = AppType.Converter Then
      sLink = "https://www.peldenor.com/kb/category/pdf-converter-for-windows/"
    ElseIf iAppType = AppType.Editor Then
      sLink = "https://www.peldenor.com/kb/category/pdf-editor-for-windows/"
    Else
      sLink = "https://www.peldenor.com/kb/category/pdf-studio-for-windows/"
    End If
    mFileHandling.ExecuteShell(sLink, "")
  End Sub

End Module
