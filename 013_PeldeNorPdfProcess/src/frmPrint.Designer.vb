<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrint
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.panelPage = New System.Windows.Forms.Panel()
        Me.picPage = New System.Windows.Forms.PictureBox()
        Me.panelBottom = New System.Windows.Forms.Panel()
        Me.cmdPrevious = New System.Windows.Forms.Button()
        Me.lblPage = New System.Windows.Forms.Label()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.chkCloseDialogBox = New System.Windows.Forms.CheckBox()
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.panelPage.SuspendLayout()
        CType(Me.picPage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelPage
        '
        Me.panelPage.AutoScroll = True
        Me.panelPage.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.panelPage.Controls.Add(Me.picPage)
        Me.panelPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelPage.Name = "panelPage"
        Me.panelPage.TabIndex = 0
        '
        'picPage
        '
        Me.picPage.Location = New System.Drawing.Point(8, 8)
        Me.picPage.Name = "picPage"
        Me.picPage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picPage.TabStop = False
        '
        'panelBottom
        '
        Me.panelBottom.Controls.Add(Me.cmdPrevious)
        Me.panelBottom.Controls.Add(Me.lblPage)
        Me.panelBottom.Controls.Add(Me.cmdNext)
        Me.panelBottom.Controls.Add(Me.chkCloseDialogBox)
        Me.panelBottom.Controls.Add(Me.cmdPrint)
        Me.panelBottom.Controls.Add(Me.cmdExit)
        Me.panelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelBottom.Name = "panelBottom"
        Me.panelBottom.Size = New System.Drawing.Size(624, 44)
        Me.panelBottom.TabIndex = 1
        '
        'cmdPrevious
        '
        Me.cmdPrevious.Location = New System.Drawing.Point(12, 9)
        Me.cmdPrevious.Name = "cmdPrevious"
        Me.cmdPrevious.Size = New System.Drawing.Size(40, 26)
        Me.cmdPrevious.TabIndex = 0
        Me.cmdPrevious.Text = "<"
        '
        'lblPage
        '
        Me.lblPage.Location = New System.Drawing.Point(58, 14)
        Me.lblPage.Name = "lblPage"
        Me.lblPage.Size = New System.Drawing.Size(110, 18)
        Me.lblPage.TabIndex = 1
        Me.lblPage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdNext
        '
        Me.cmdNext.Location = New System.Drawing.Point(174, 9)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(40, 26)
        Me.cmdNext.TabIndex = 2
        Me.cmdNext.Text = ">"
        '
        'chkCloseDialogBox
        '
        Me.chkCloseDialogBox.Location = New System.Drawing.Point(228, 13)
        Me.chkCloseDialogBox.Name = "chkCloseDialogBox"
        Me.chkCloseDialogBox.Size = New System.Drawing.Size(180, 20)
        Me.chkCloseDialogBox.TabIndex = 3
        Me.chkCloseDialogBox.Text = "Close after printing"
        '
        'cmdPrint
        '
        Me.cmdPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPrint.Location = New System.Drawing.Point(426, 9)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(90, 26)
        Me.cmdPrint.TabIndex = 4
        Me.cmdPrint.Text = "Print ..."
        '
        'cmdExit
        '
        Me.cmdExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExit.Location = New System.Drawing.Point(522, 9)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(90, 26)
        Me.cmdExit.TabIndex = 5
        Me.cmdExit.Text = "Exit"
        '
        'frmPrint
        '
        Me.CancelButton = Me.cmdExit
        Me.ClientSize = New System.Drawing.Size(624, 561)
        Me.Controls.Add(Me.panelPage)
        Me.Controls.Add(Me.panelBottom)
        Me.Name = "frmPrint"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Print"
        Me.panelPage.ResumeLayout(False)
        Me.panelPage.PerformLayout()
        CType(Me.picPage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents panelPage As System.Windows.Forms.Panel
    Friend WithEvents picPage As System.Windows.Forms.PictureBox
    Friend WithEvents panelBottom As System.Windows.Forms.Panel
    Friend WithEvents cmdPrevious As System.Windows.Forms.Button
    Friend WithEvents lblPage As System.Windows.Forms.Label
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents chkCloseDialogBox As System.Windows.Forms.CheckBox
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
End Class
