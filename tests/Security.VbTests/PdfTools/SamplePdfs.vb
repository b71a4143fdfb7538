Imports System.Drawing
Imports System.IO

''' <summary>
''' The PDFs the tool tests work on, made once: Sample.pdf has four pages, one bookmark per page
''' ("Chapter One" to "Chapter Four", each page's text naming its chapter; page 1 has a second
''' bookmark, "Contents", above its chapter) and a red picture on page 1 and a green one on page 2;
''' Attached.pdf is Sample.pdf with note.txt attached; Locked.pdf needs the password "secret";
''' Scan.pdf is a picture of the words "Scanned invoice 4711", turned by a degree as scans are,
''' without text.
''' </summary>
Public Class SamplePdfs
    Public ReadOnly Folder As String = NewTempDir()

    Public Sub New()
        For Each objPicture In {New With {.Name = "red.png", .Color = Color.Red}, New With {.Name = "green.png", .Color = Color.Green}}
            Using objImage As New Bitmap(200, 120), g As Graphics = Graphics.FromImage(objImage)
                g.Clear(objPicture.Color)
                objImage.Save(Path.Combine(Folder, objPicture.Name), Imaging.ImageFormat.Png)
            End Using
        Next
        Using objScan As New Bitmap(560, 100), g As Graphics = Graphics.FromImage(objScan), objFont As New Font("DejaVu Sans", 24)
            g.Clear(Color.White)
            g.RotateTransform(1)
            g.DrawString("Scanned invoice 4711", objFont, Brushes.Black, 10, 30)
            objScan.Save(Path.Combine(Folder, "scan.png"), Imaging.ImageFormat.Png)
        End Using
        HtmlToPdf("Sample", "<h1>Contents</h1>" & String.Join("<p style=""page-break-before:always""></p>", {"One", "Two", "Three", "Four"}.Select(Function(c, i) "<h1>Chapter " & c & "</h1><p>Text of chapter " & c & ".</p>" & If(i < 2, "<img src=""" & {"red", "green"}(i) & ".png"">", ""))))
        HtmlToPdf("Scan", "<img src=""scan.png"">")
        File.WriteAllText(Path.Combine(Folder, "note.txt"), "Note inside")
        Tool("qpdf", """" & Sample & """ --add-attachment """ & Path.Combine(Folder, "note.txt") & """ -- """ & Path.Combine(Folder, "Attached.pdf") & """")
        Tool("qpdf", "--encrypt secret owner 256 -- """ & Sample & """ """ & Path.Combine(Folder, "Locked.pdf") & """")
    End Sub

    ''' <summary>strName.pdf from the HTML body strBody, through LibreOffice's Writer (headings make bookmarks).</summary>
    Private Sub HtmlToPdf(strName As String, strBody As String)
        File.WriteAllText(Path.Combine(Folder, strName & ".html"), "<html><body>" & strBody & "</body></html>")
        Tool("soffice", "-env:UserInstallation=file://" & Folder & "/profile --headless --infilter=""HTML (StarWriter)"" --convert-to pdf --outdir """ & Folder & """ """ & Path.Combine(Folder, strName & ".html") & """")
    End Sub

    Public ReadOnly Property Sample As String
        Get
            Return Path.Combine(Folder, "Sample.pdf")
        End Get
    End Property

    ''' <summary>A copy of the sample strName in a new folder, for a tool to change.</summary>
    Public Function CopyOf(strName As String) As String
        Dim strCopy As String = Path.Combine(NewTempDir(), strName)
        File.Copy(Path.Combine(Folder, strName), strCopy)
        Return strCopy
    End Function
End Class
