' Fills the files list view with one row per path key in PDFParameters.dicFiles, showing file
' name, size, last write time and folder. Paths already present as item names are skipped, so
' repeated calls only append new entries. Small shell icons are cached in the image list, keyed by
' extension, with a blank image used when the icon lookup fails. Any other error goes to the
' global error handler.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports PeldeNor.PdfHelper
Imports PeldeNor.PdfHelper.mErrorHandling
Imports PeldeNor.PdfHelper.mFileHandling
Imports PeldeNor.PdfHelper.mNotifications
Imports PeldeNor.PdfHelper.mSettings

Partial Public Class frmShellOptions
    Inherits System.Windows.Forms.Form

#Region "Files Form"

    ''' <summary>
    ''' New rows are gathered in a list and added with a single AddRange call. The icon block
    ''' switches to Resume Next locally. icoTemp is reset first, so a failed lookup leaves it
    ''' Nothing. ToBitmap then raises an error too, which sets Err.Number and adds the blank image
    ''' instead. Jumping to EH is restored afterwards.
    ''' </summary>
    Private Sub ShowFiles()
10:     On Error GoTo EH
        '******************************************************************************
        'Lists files details in the listview
        '******************************************************************************

20:     Dim strKey As String
30:     Dim lviTemp As System.Windows.Forms.ListViewItem = Nothing
40:     Dim icoTemp As System.Drawing.Icon
50:     Dim strExtension As String = ""
70:     Dim fiFile As System.IO.FileInfo = Nothing
80:     Dim lviItems As New List(Of ListViewItem)

90:     For Each strKey In PDFParameters.dicFiles.Keys

100:        If lvFiles.Items.ContainsKey(strKey) = False Then

110:            strExtension = GetExtensionNameFromFileName(strKey)

130:            If ilFiles.Images.ContainsKey(strExtension) = False Then

140:                On Error Resume Next
145:                icoTemp = Nothing
150:                icoTemp = FileAssociatedIcon.GetIconForExtension(strExtension, ShellIconSize.SmallIcon)
160:                ilFiles.Images.Add(strExtension, icoTemp.ToBitmap())
170:                If Err.Number Then
180:                    ilFiles.Images.Add(strExtension, My.Resources.blank)
190:                End If
195:                If icoTemp IsNot Nothing Then icoTemp.Dispose()
200:                Err.Clear()
205:                On Error GoTo EH

210:            End If

220:            fiFile = My.Computer.FileSystem.GetFileInfo(strKey)
230:            lviTemp = New System.Windows.Forms.ListViewItem(New String() {fncGetFileName(strKey),
                                                                              GetFileSizeFromBytes(CULng(fiFile.Length)),
                                                                              CStr(fiFile.LastWriteTime),
                                                                              fncGetFolderPath(strKey)})

240:            lviTemp.ImageKey = strExtension
250:            lviTemp.Name = strKey
260:            lviItems.Add(lviTemp)

270:        End If

280:    Next

290:    Me.lvFiles.Items.AddRange(lviItems.ToArray)
300:    lviItems.Clear()
310:    lviItems = Nothing

320:    Exit Sub

' Erl gives the numbered label of the failing statement, for example 230 when building a row
' fails. It is passed to the global handler together with the routine name.
EH:
330:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmShellOptions.ShowFiles")
    End Sub

#End Region

End Class
