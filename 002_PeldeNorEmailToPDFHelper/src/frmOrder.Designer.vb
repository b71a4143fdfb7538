<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmOrder
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lvFiles = New System.Windows.Forms.ListView()
        Me.colFile = New System.Windows.Forms.ColumnHeader()
        Me.colReceived = New System.Windows.Forms.ColumnHeader()
        Me.ilFiles = New System.Windows.Forms.ImageList(Me.components)
        Me.il16 = New System.Windows.Forms.ImageList(Me.components)
        Me.lblFiles = New System.Windows.Forms.Label()
        Me.lblOnePDFName = New System.Windows.Forms.Label()
        Me.txtOnePDFName = New System.Windows.Forms.TextBox()
        Me.cmdUp = New System.Windows.Forms.Button()
        Me.cmdDown = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lvFiles
        '
        Me.lvFiles.CheckBoxes = True
        Me.lvFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFile, Me.colReceived})
        Me.lvFiles.FullRowSelect = True
        Me.lvFiles.HideSelection = False
        Me.lvFiles.Location = New System.Drawing.Point(12, 30)
        Me.lvFiles.MultiSelect = False
        Me.lvFiles.Name = "lvFiles"
        Me.lvFiles.Size = New System.Drawing.Size(520, 260)
        Me.lvFiles.SmallImageList = Me.ilFiles
        Me.lvFiles.TabIndex = 1
        Me.lvFiles.View = System.Windows.Forms.View.Details
        '
        'colFile
        '
        Me.colFile.Text = "File"
        Me.colFile.Width = 380
        '
        'colReceived
        '
        Me.colReceived.Text = "Size"
        Me.colReceived.Width = 130
        '
        'ilFiles
        '
        Me.ilFiles.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilFiles.ImageSize = New System.Drawing.Size(16, 16)
        '
        'il16
        '
        Me.il16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.il16.ImageSize = New System.Drawing.Size(16, 16)
        '
        'lblFiles
        '
        Me.lblFiles.Location = New System.Drawing.Point(12, 9)
        Me.lblFiles.Name = "lblFiles"
        Me.lblFiles.Size = New System.Drawing.Size(400, 18)
        Me.lblFiles.TabIndex = 0
        Me.lblFiles.Text = "Check and order the files to process"
        '
        'lblOnePDFName
        '
        Me.lblOnePDFName.Location = New System.Drawing.Point(12, 300)
        Me.lblOnePDFName.Name = "lblOnePDFName"
        Me.lblOnePDFName.Size = New System.Drawing.Size(90, 18)
        Me.lblOnePDFName.TabIndex = 2
        Me.lblOnePDFName.Text = "PDF Name:"
        Me.lblOnePDFName.Visible = False
        '
        'txtOnePDFName
        '
        Me.txtOnePDFName.Location = New System.Drawing.Point(104, 297)
        Me.txtOnePDFName.Name = "txtOnePDFName"
        Me.txtOnePDFName.Size = New System.Drawing.Size(428, 20)
        Me.txtOnePDFName.TabIndex = 3
        Me.txtOnePDFName.Visible = False
        '
        'cmdUp
        '
        Me.cmdUp.Location = New System.Drawing.Point(540, 30)
        Me.cmdUp.Name = "cmdUp"
        Me.cmdUp.Size = New System.Drawing.Size(90, 26)
        Me.cmdUp.TabIndex = 4
        Me.cmdUp.Text = "Up"
        '
        'cmdDown
        '
        Me.cmdDown.Location = New System.Drawing.Point(540, 62)
        Me.cmdDown.Name = "cmdDown"
        Me.cmdDown.Size = New System.Drawing.Size(90, 26)
        Me.cmdDown.TabIndex = 5
        Me.cmdDown.Text = "Down"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(444, 330)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(90, 28)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(540, 330)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(90, 28)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Cancel"
        '
        'frmOrder
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(642, 370)
        Me.Controls.Add(Me.lblFiles)
        Me.Controls.Add(Me.lvFiles)
        Me.Controls.Add(Me.lblOnePDFName)
        Me.Controls.Add(Me.txtOnePDFName)
        Me.Controls.Add(Me.cmdUp)
        Me.Controls.Add(Me.cmdDown)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOrder"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Order of the Files"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lvFiles As System.Windows.Forms.ListView
    Friend WithEvents colFile As System.Windows.Forms.ColumnHeader
    Friend WithEvents colReceived As System.Windows.Forms.ColumnHeader
    Friend WithEvents ilFiles As System.Windows.Forms.ImageList
    Friend WithEvents il16 As System.Windows.Forms.ImageList
    Friend WithEvents lblFiles As System.Windows.Forms.Label
    Friend WithEvents lblOnePDFName As System.Windows.Forms.Label
    Friend WithEvents txtOnePDFName As System.Windows.Forms.TextBox
    Friend WithEvents cmdUp As System.Windows.Forms.Button
    Friend WithEvents cmdDown As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
