<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPdfToText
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
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.gbFormat = New System.Windows.Forms.GroupBox()
        Me.optText = New System.Windows.Forms.RadioButton()
        Me.optHtml = New System.Windows.Forms.RadioButton()
        Me.gbPages = New System.Windows.Forms.GroupBox()
        Me.optOneFile = New System.Windows.Forms.RadioButton()
        Me.optFilePerPage = New System.Windows.Forms.RadioButton()
        Me.lblFolder = New System.Windows.Forms.Label()
        Me.tbFolder = New System.Windows.Forms.TextBox()
        Me.cmdChooseFolder = New System.Windows.Forms.Button()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.cmdConvert = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.gbFormat.SuspendLayout()
        Me.gbPages.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.Gray
        Me.lblTitle.Location = New System.Drawing.Point(12, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(436, 24)
        Me.lblTitle.TabIndex = 0
        '
        'gbFormat
        '
        Me.gbFormat.Controls.Add(Me.optText)
        Me.gbFormat.Controls.Add(Me.optHtml)
        Me.gbFormat.Location = New System.Drawing.Point(12, 42)
        Me.gbFormat.Name = "gbFormat"
        Me.gbFormat.Size = New System.Drawing.Size(210, 75)
        Me.gbFormat.TabIndex = 1
        Me.gbFormat.TabStop = False
        Me.gbFormat.Text = "Format"
        '
        'optText
        '
        Me.optText.Location = New System.Drawing.Point(12, 20)
        Me.optText.Name = "optText"
        Me.optText.Size = New System.Drawing.Size(180, 20)
        Me.optText.TabIndex = 0
        Me.optText.Text = "Text (.txt)"
        '
        'optHtml
        '
        Me.optHtml.Location = New System.Drawing.Point(12, 45)
        Me.optHtml.Name = "optHtml"
        Me.optHtml.Size = New System.Drawing.Size(180, 20)
        Me.optHtml.TabIndex = 1
        Me.optHtml.Text = "HTML (.htm)"
        '
        'gbPages
        '
        Me.gbPages.Controls.Add(Me.optOneFile)
        Me.gbPages.Controls.Add(Me.optFilePerPage)
        Me.gbPages.Location = New System.Drawing.Point(238, 42)
        Me.gbPages.Name = "gbPages"
        Me.gbPages.Size = New System.Drawing.Size(210, 75)
        Me.gbPages.TabIndex = 2
        Me.gbPages.TabStop = False
        Me.gbPages.Text = "Pages"
        '
        'optOneFile
        '
        Me.optOneFile.Location = New System.Drawing.Point(12, 20)
        Me.optOneFile.Name = "optOneFile"
        Me.optOneFile.Size = New System.Drawing.Size(190, 20)
        Me.optOneFile.TabIndex = 0
        Me.optOneFile.Text = "One file for all pages"
        '
        'optFilePerPage
        '
        Me.optFilePerPage.Location = New System.Drawing.Point(12, 45)
        Me.optFilePerPage.Name = "optFilePerPage"
        Me.optFilePerPage.Size = New System.Drawing.Size(190, 20)
        Me.optFilePerPage.TabIndex = 1
        Me.optFilePerPage.Text = "One file per page"
        '
        'lblFolder
        '
        Me.lblFolder.Location = New System.Drawing.Point(12, 128)
        Me.lblFolder.Name = "lblFolder"
        Me.lblFolder.Size = New System.Drawing.Size(200, 16)
        Me.lblFolder.TabIndex = 3
        Me.lblFolder.Text = "Save In"
        '
        'tbFolder
        '
        Me.tbFolder.Location = New System.Drawing.Point(12, 147)
        Me.tbFolder.Name = "tbFolder"
        Me.tbFolder.Size = New System.Drawing.Size(340, 20)
        Me.tbFolder.TabIndex = 4
        '
        'cmdChooseFolder
        '
        Me.cmdChooseFolder.Location = New System.Drawing.Point(358, 145)
        Me.cmdChooseFolder.Name = "cmdChooseFolder"
        Me.cmdChooseFolder.Size = New System.Drawing.Size(90, 24)
        Me.cmdChooseFolder.TabIndex = 5
        Me.cmdChooseFolder.Text = "Choose .."
        '
        'lblWarning
        '
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(12, 178)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(436, 30)
        Me.lblWarning.TabIndex = 6
        '
        'cmdConvert
        '
        Me.cmdConvert.Location = New System.Drawing.Point(262, 214)
        Me.cmdConvert.Name = "cmdConvert"
        Me.cmdConvert.Size = New System.Drawing.Size(90, 26)
        Me.cmdConvert.TabIndex = 7
        Me.cmdConvert.Text = "Convert"
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(358, 214)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(90, 26)
        Me.cmdExit.TabIndex = 8
        Me.cmdExit.Text = "Exit"
        '
        'frmPdfToText
        '
        Me.AcceptButton = Me.cmdConvert
        Me.CancelButton = Me.cmdExit
        Me.ClientSize = New System.Drawing.Size(460, 252)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.gbFormat)
        Me.Controls.Add(Me.gbPages)
        Me.Controls.Add(Me.lblFolder)
        Me.Controls.Add(Me.tbFolder)
        Me.Controls.Add(Me.cmdChooseFolder)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.cmdConvert)
        Me.Controls.Add(Me.cmdExit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPdfToText"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PDF to Text"
        Me.gbFormat.ResumeLayout(False)
        Me.gbPages.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents gbFormat As System.Windows.Forms.GroupBox
    Friend WithEvents optText As System.Windows.Forms.RadioButton
    Friend WithEvents optHtml As System.Windows.Forms.RadioButton
    Friend WithEvents gbPages As System.Windows.Forms.GroupBox
    Friend WithEvents optOneFile As System.Windows.Forms.RadioButton
    Friend WithEvents optFilePerPage As System.Windows.Forms.RadioButton
    Friend WithEvents lblFolder As System.Windows.Forms.Label
    Friend WithEvents tbFolder As System.Windows.Forms.TextBox
    Friend WithEvents cmdChooseFolder As System.Windows.Forms.Button
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents cmdConvert As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
End Class
