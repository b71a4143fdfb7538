' Shows a rendered page in a picture box inside a scrolling panel, lets the user drag the picture
' to pan, and keeps it centered when it is smaller than the panel. Load restores the saved size
' and window state from mSettings.objUISettings, and closing writes them back through the same
' object. MouseDown records the drag origin that MouseMove reads while the left button is held.
' Each handler passes failures to subGlobalErrorHandler with its Erl label and a routine name.
Imports PeldeNor.PdfHelper

Public Class frmViewPage


    ''' <summary>
    ''' Only stores the press position relative to the picture box; picPage_MouseMove needs this
    ''' value set before it can pan.
    ''' </summary>
    Private Sub picPage_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles picPage.MouseDown
10:     On Error GoTo ErrorHandler

20:     m_PanStartPoint = New Point(e.X, e.Y)

30:     Exit Sub
ErrorHandler:
40:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewPage.pb1_MouseDown")
    End Sub

    ''' <summary>
    ''' AutoScrollPosition reads back as negative offsets but is set with positive ones, so
    ''' subtracting the current value adds the existing scroll to the drag distance. Example:
    ''' scrolled 100 pixels right (X reads -100), pressed at X 50 and now at X 30 gives DeltaX 20
    ''' and a new position of 20 - (-100) = 120.
    ''' </summary>
    Private Sub picPage_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles picPage.MouseMove
10:     On Error GoTo ErrorHandler

20:     If (e.Button = Windows.Forms.MouseButtons.Left) Then
30:         Dim DeltaX As Integer = m_PanStartPoint.X - e.X
40:         Dim DeltaY As Integer = m_PanStartPoint.Y - e.Y
50:         panelMain.AutoScrollPosition = New Point((DeltaX - panelMain.AutoScrollPosition.X),
                    (DeltaY - panelMain.AutoScrollPosition.Y))
60:     End If

70:     Exit Sub
ErrorHandler:
80:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewPage.pb1_MouseMove")
    End Sub

    ''' <summary>
    ''' The stored size is raised to at least 800 by 500 before it is applied, and any saved state
    ''' other than Normal opens maximized, which matches SaveUISettings writing 0 or 1. The picture
    ''' is then centered horizontally; the Double from / is rounded into the Integer, so a
    ''' 1001-pixel panel and a 600-pixel picture give 200.5, stored as 200.
    ''' </summary>
    Private Sub frmViewPage_Load(sender As Object, e As EventArgs) Handles Me.Load
10:     On Error GoTo ErrorHandler

        '------------------------------------
        '   Restore UI Settings
        '------------------------------------
        mSettings.objUISettings.ReadUIPdfPageViewer()

270:    Dim lngWindowLeft As Integer = mSettings.objUISettings.PdfPageViewer_Form_Width
280:    Dim lngWindowTop As Integer = mSettings.objUISettings.PdfPageViewer_Form_Height

290:    If lngWindowLeft < 800 Then lngWindowLeft = 800
300:    If lngWindowTop < 500 Then lngWindowTop = 500

310:    Me.Width = lngWindowLeft
320:    Me.Height = lngWindowTop

330:    If mSettings.objUISettings.PdfPageViewer_WindowState = FormWindowState.Normal Then
340:        Me.WindowState = FormWindowState.Normal
350:    Else
360:        Me.WindowState = FormWindowState.Maximized
370:    End If

20:     Dim lngRemainder As Integer = 0

        ' Set the PictureBox to display the image at its natural size.
30:     picPage.SizeMode = PictureBoxSizeMode.AutoSize
40:     picPage.Cursor = Cursors.Hand

50:     If picPage.Width >= panelMain.Width Then
60:         lngRemainder = 0
70:     Else
80:         lngRemainder = ((panelMain.Width - picPage.Width) / 2)
90:     End If

100:    picPage.Location = New Point(lngRemainder, 0)

110:    Exit Sub
ErrorHandler:
120:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewPage.Load")
    End Sub

    Private Sub frmViewPage_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
10:     On Error GoTo ErrorHandler

20:     SaveUISettings()

40:     Exit Sub
ErrorHandler:
50:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewPage.FormClosing")
    End Sub
    ''' <summary>
    ''' Width and height are written only in the Normal state, so a maximized session does not
    ''' overwrite the restored size; the state is stored as 1 for maximized and 0 otherwise,
    ''' minimized included.
    ''' </summary>
    Private Sub SaveUISettings()
10:     On Error GoTo ErrorHandler

20:     With mSettings.objUISettings
30:         If Me.WindowState = FormWindowState.Normal Then
40:             mSettings.objUISettings.PdfPageViewer_Form_Width = Me.Width
50:             mSettings.objUISettings.PdfPageViewer_Form_Height = Me.Height
60:         End If

70:         If Me.WindowState = FormWindowState.Maximized Then
80:             mSettings.objUISettings.PdfPageViewer_WindowState = 1
90:         Else
100:            mSettings.objUISettings.PdfPageViewer_WindowState = 0
110:        End If

120:        .SaveUIPdfPageViewer()
130:    End With

140:    Exit Sub
ErrorHandler:
150:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewPage.SaveUISettings")
    End Sub

    ''' <summary>
    ''' Resize fires repeatedly while the border is dragged, so the picture is recentered
    ''' continuously rather than only when sizing ends.
    ''' </summary>
    Private Sub frmViewPage_Resize(sender As Object, e As EventArgs) Handles Me.Resize
10:     On Error GoTo ErrorHandler

20:     AdjustDisplayPDFs()

30:     Exit Sub
ErrorHandler:
40:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewPage_Resize")
    End Sub

    ''' <summary>
    ''' Resets vertical scroll to the top, then centers the picture on each axis where it is smaller
    ''' than the panel and pins it to 0 where it is not; a 300-pixel-high picture in a 500-pixel
    ''' panel gets Top 100.
    ''' </summary>
    Private Sub AdjustDisplayPDFs(Optional blnReset As Boolean = False)
10:     On Error GoTo ErrorHandler

30:     panelMain.VerticalScroll.Value = 0


40:     If picPage.Width >= panelMain.Width Then
50:         picPage.Left = (0)
60:     Else
70:         picPage.Left = ((panelMain.Width - picPage.Width) / 2)
80:     End If

90:     If picPage.Height >= panelMain.Height Then
100:        picPage.Top = (0)
110:    Else
120:        picPage.Top = ((panelMain.Height - picPage.Height) / 2)
130:    End If

140:    panelMain.Invalidate()


150:    Exit Sub
ErrorHandler:
160:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewPage.AdjustDisplayPDFs")
    End Sub

    ''' <summary>
    ''' Enforces a minimum of 800 by 600 when a move or resize finishes, and only in the Normal
    ''' state.
    ''' </summary>
    Private Sub frmViewPage_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
10:     On Error GoTo ErrorHandler


20:     If Me.WindowState = FormWindowState.Normal Then
30:         Dim lngWindowLeft As Integer = Me.Width
40:         Dim lngWindowTop As Integer = Me.Height

50:         If lngWindowLeft < 800 Then
60:             Me.Width = 800
70:         End If
80:         If lngWindowTop < 600 Then
90:             Me.Height = 600
100:        End If
110:    End If


120:    Exit Sub
ErrorHandler:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewPage_ResizeEnd")
    End Sub


    ''' <summary>
    ''' Drag origin written by MouseDown and read by MouseMove; it is not updated during a drag, so
    ''' each move measures from the original press point.
    ''' </summary>
    Private m_PanStartPoint As New Point

    Private Sub picPage_Click(sender As Object, e As EventArgs) Handles picPage.Click

    End Sub
End Class
