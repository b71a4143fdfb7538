''' <summary>
''' Toast-style alert, sized to its background image, that starts just below the working area at the
''' right edge and rises 50 pixels per TmrMove tick until fully shown; TmrUnload closes it, and
''' Cancel sets mMain.blnCancelProcessing before hiding it.
''' </summary>
Public Class fOutlookAlert

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        mMain.blnCancelProcessing = True
        Hide()
    End Sub

    Private Sub fOutlookAlert_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

10:     On Error Resume Next

20:     Width = ImgMsnBG.Width

30:     Height = ImgMsnBG.Height

        lblMessage.Parent = ImgMsnBG
        lblMessage.BackColor = Color.Transparent

        SetDesktopLocation(My.Computer.Screen.WorkingArea.Right - Width, My.Computer.Screen.WorkingArea.Bottom)

60:     Err.Clear()
    End Sub

    ''' <summary>
    ''' With Height 130 the top moves to 50, 100, then 150 above Bottom before stopping, so the last
    ''' step can overshoot by up to 49 pixels.
    ''' </summary>
    Private Sub TmrMove_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TmrMove.Tick

10:     On Error Resume Next

20:     If Top <= My.Computer.Screen.WorkingArea.Bottom - Height Then

30:         TmrMove.Enabled = False

40:
50:
        Else

60:         Top -= 50

70:
        End If

80:     Err.Clear()
    End Sub

    Private Sub TmrUnload_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TmrUnload.Tick
        Close()
    End Sub
End Class
