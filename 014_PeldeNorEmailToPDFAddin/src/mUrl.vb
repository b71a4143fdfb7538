''' <summary>
''' The add-in's pages on the web, opened in the browser.
''' </summary>
Public Module mUrl
    Public Const CONST_PRODUCT_URL As String = "https://www.pdfexporter.example/"

    Public Sub PurchaseUrl()
        ExecuteShell(CONST_PRODUCT_URL & "purchase/")
    End Sub

    Public Sub VideoUrl()
        ExecuteShell(CONST_PRODUCT_URL & "video-tutorials/")
    End Sub

    Public Sub ProductUrl()
        ExecuteShell(CONST_PRODUCT_URL)
    End Sub

    Public Sub CompanyUrl()
        ExecuteShell("https://www.peldenor.com/")
    End Sub

    ''' <summary>
    ''' The product page offers the latest version; unless blnSilent it is opened.
    ''' </summary>
    Public Sub subCheckUpgrade(ByVal blnSilent As Boolean)
        If Not blnSilent Then ProductUrl()
    End Sub
End Module
