<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQuickPrint
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmQuickPrint))
        Me.panelLeft = New System.Windows.Forms.Panel()
        Me.optLandscape = New System.Windows.Forms.RadioButton()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.optPortrait = New System.Windows.Forms.RadioButton()
        Me.cboPrinters = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkCollate = New System.Windows.Forms.CheckBox()
        Me.cboPageSize = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.chkPrintBothSides = New System.Windows.Forms.CheckBox()
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.optCurrentPage = New System.Windows.Forms.RadioButton()
        Me.tbPages = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.optCustomPages = New System.Windows.Forms.RadioButton()
        Me.optAllPages = New System.Windows.Forms.RadioButton()
        Me.chkPrintGrayscale = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cboCopies = New System.Windows.Forms.ComboBox()
        Me.il16 = New System.Windows.Forms.ImageList(Me.components)
        Me.panelLeft.SuspendLayout
        Me.GroupBox1.SuspendLayout
        Me.SuspendLayout
        '
        'panelLeft
        '
        Me.panelLeft.Controls.Add(Me.optLandscape)
        Me.panelLeft.Controls.Add(Me.lblWarning)
        Me.panelLeft.Controls.Add(Me.optPortrait)
        Me.panelLeft.Controls.Add(Me.cboPrinters)
        Me.panelLeft.Controls.Add(Me.Label4)
        Me.panelLeft.Controls.Add(Me.chkCollate)
        Me.panelLeft.Controls.Add(Me.cboPageSize)
        Me.panelLeft.Controls.Add(Me.Label1)
        Me.panelLeft.Controls.Add(Me.Label6)
        Me.panelLeft.Controls.Add(Me.chkPrintBothSides)
        Me.panelLeft.Controls.Add(Me.cmdPrint)
        Me.panelLeft.Controls.Add(Me.cmdExit)
        Me.panelLeft.Controls.Add(Me.GroupBox1)
        Me.panelLeft.Controls.Add(Me.chkPrintGrayscale)
        Me.panelLeft.Controls.Add(Me.Label8)
        Me.panelLeft.Controls.Add(Me.cboCopies)
        Me.panelLeft.Location = New System.Drawing.Point(12, 12)
        Me.panelLeft.Name = "panelLeft"
        Me.panelLeft.Size = New System.Drawing.Size(333, 397)
        Me.panelLeft.TabIndex = 19
        '
        'optLandscape
        '
        Me.optLandscape.AutoSize = true
        Me.optLandscape.Location = New System.Drawing.Point(173, 76)
        Me.optLandscape.Name = "optLandscape"
        Me.optLandscape.Size = New System.Drawing.Size(78, 17)
        Me.optLandscape.TabIndex = 1
        Me.optLandscape.Text = "Landscape"
        Me.optLandscape.UseVisualStyleBackColor = true
        '
        'lblWarning
        '
        Me.lblWarning.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(14, 352)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(305, 43)
        Me.lblWarning.TabIndex = 36
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'optPortrait
        '
        Me.optPortrait.AutoSize = true
        Me.optPortrait.Checked = true
        Me.optPortrait.Location = New System.Drawing.Point(89, 76)
        Me.optPortrait.Name = "optPortrait"
        Me.optPortrait.Size = New System.Drawing.Size(58, 17)
        Me.optPortrait.TabIndex = 2
        Me.optPortrait.TabStop = true
        Me.optPortrait.Text = "Portrait"
        Me.optPortrait.UseVisualStyleBackColor = true
        '
        'cboPrinters
        '
        Me.cboPrinters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPrinters.FormattingEnabled = true
        Me.cboPrinters.Location = New System.Drawing.Point(85, 10)
        Me.cboPrinters.Name = "cboPrinters"
        Me.cboPrinters.Size = New System.Drawing.Size(234, 21)
        Me.cboPrinters.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label4.Location = New System.Drawing.Point(11, 76)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(76, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Orientation:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkCollate
        '
        Me.chkCollate.AutoSize = true
        Me.chkCollate.Location = New System.Drawing.Point(223, 110)
        Me.chkCollate.Name = "chkCollate"
        Me.chkCollate.Size = New System.Drawing.Size(58, 17)
        Me.chkCollate.TabIndex = 9
        Me.chkCollate.Text = "Collate"
        Me.chkCollate.UseVisualStyleBackColor = true
        '
        'cboPageSize
        '
        Me.cboPageSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPageSize.FormattingEnabled = true
        Me.cboPageSize.Location = New System.Drawing.Point(85, 43)
        Me.cboPageSize.Name = "cboPageSize"
        Me.cboPageSize.Size = New System.Drawing.Size(234, 21)
        Me.cboPageSize.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label1.Location = New System.Drawing.Point(11, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Paper Size:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label6.Location = New System.Drawing.Point(11, 13)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(50, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Printer:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkPrintBothSides
        '
        Me.chkPrintBothSides.AutoSize = true
        Me.chkPrintBothSides.Location = New System.Drawing.Point(89, 166)
        Me.chkPrintBothSides.Name = "chkPrintBothSides"
        Me.chkPrintBothSides.Size = New System.Drawing.Size(155, 17)
        Me.chkPrintBothSides.TabIndex = 8
        Me.chkPrintBothSides.Text = "Print on both sides of paper"
        Me.chkPrintBothSides.UseVisualStyleBackColor = true
        '
        'cmdPrint
        '
        Me.cmdPrint.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdPrint.ImageKey = "print"
        Me.cmdPrint.ImageList = Me.il16
        Me.cmdPrint.Location = New System.Drawing.Point(93, 321)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(110, 28)
        Me.cmdPrint.TabIndex = 15
        Me.cmdPrint.Text = "Print"
        Me.cmdPrint.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdPrint.UseVisualStyleBackColor = true
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.Location = New System.Drawing.Point(209, 321)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(110, 28)
        Me.cmdExit.TabIndex = 16
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.UseVisualStyleBackColor = true
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optCurrentPage)
        Me.GroupBox1.Controls.Add(Me.tbPages)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.optCustomPages)
        Me.GroupBox1.Controls.Add(Me.optAllPages)
        Me.GroupBox1.Location = New System.Drawing.Point(14, 189)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(305, 114)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = false
        Me.GroupBox1.Text = "Print Range"
        '
        'optCurrentPage
        '
        Me.optCurrentPage.AutoSize = true
        Me.optCurrentPage.Location = New System.Drawing.Point(22, 42)
        Me.optCurrentPage.Name = "optCurrentPage"
        Me.optCurrentPage.Size = New System.Drawing.Size(87, 17)
        Me.optCurrentPage.TabIndex = 6
        Me.optCurrentPage.Text = "Current Page"
        Me.optCurrentPage.UseVisualStyleBackColor = true
        '
        'tbPages
        '
        Me.tbPages.Location = New System.Drawing.Point(106, 65)
        Me.tbPages.Name = "tbPages"
        Me.tbPages.Size = New System.Drawing.Size(185, 20)
        Me.tbPages.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label2.Location = New System.Drawing.Point(111, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(180, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "E.g., 1,3,5, 1-5"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'optCustomPages
        '
        Me.optCustomPages.AutoSize = true
        Me.optCustomPages.Location = New System.Drawing.Point(22, 65)
        Me.optCustomPages.Name = "optCustomPages"
        Me.optCustomPages.Size = New System.Drawing.Size(55, 17)
        Me.optCustomPages.TabIndex = 2
        Me.optCustomPages.Text = "Pages"
        Me.optCustomPages.UseVisualStyleBackColor = true
        '
        'optAllPages
        '
        Me.optAllPages.AutoSize = true
        Me.optAllPages.Location = New System.Drawing.Point(22, 19)
        Me.optAllPages.Name = "optAllPages"
        Me.optAllPages.Size = New System.Drawing.Size(69, 17)
        Me.optAllPages.TabIndex = 1
        Me.optAllPages.Text = "All Pages"
        Me.optAllPages.UseVisualStyleBackColor = true
        '
        'chkPrintGrayscale
        '
        Me.chkPrintGrayscale.AutoSize = true
        Me.chkPrintGrayscale.Location = New System.Drawing.Point(89, 143)
        Me.chkPrintGrayscale.Name = "chkPrintGrayscale"
        Me.chkPrintGrayscale.Size = New System.Drawing.Size(109, 17)
        Me.chkPrintGrayscale.TabIndex = 5
        Me.chkPrintGrayscale.Text = "Print as grayscale"
        Me.chkPrintGrayscale.UseVisualStyleBackColor = true
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label8.Location = New System.Drawing.Point(11, 111)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(50, 13)
        Me.Label8.TabIndex = 6
        Me.Label8.Text = "Copies:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboCopies
        '
        Me.cboCopies.FormattingEnabled = true
        Me.cboCopies.Location = New System.Drawing.Point(89, 108)
        Me.cboCopies.Name = "cboCopies"
        Me.cboCopies.Size = New System.Drawing.Size(128, 21)
        Me.cboCopies.TabIndex = 7
        '
        'il16
        '
        Me.il16.ImageStream = CType(resources.GetObject("il16.ImageStream"),System.Windows.Forms.ImageListStreamer)
        Me.il16.TransparentColor = System.Drawing.Color.Transparent
        Me.il16.Images.SetKeyName(0, "print")
        '
        'frmQuickPrint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(358, 421)
        Me.Controls.Add(Me.panelLeft)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmQuickPrint"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Print"
        Me.panelLeft.ResumeLayout(false)
        Me.panelLeft.PerformLayout
        Me.GroupBox1.ResumeLayout(false)
        Me.GroupBox1.PerformLayout
        Me.ResumeLayout(false)

End Sub

    Friend WithEvents panelLeft As Panel
    Friend WithEvents optLandscape As RadioButton
    Friend WithEvents lblWarning As Label
    Friend WithEvents optPortrait As RadioButton
    Friend WithEvents cboPrinters As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents chkCollate As CheckBox
    Friend WithEvents cboPageSize As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents chkPrintBothSides As CheckBox
    Friend WithEvents cmdPrint As Button
    Friend WithEvents cmdExit As Button
    Friend WithEvents GroupBox1 As GroupBox
    Public WithEvents optCurrentPage As RadioButton
    Friend WithEvents tbPages As TextBox
    Friend WithEvents Label2 As Label
    Public WithEvents optCustomPages As RadioButton
    Public WithEvents optAllPages As RadioButton
    Friend WithEvents chkPrintGrayscale As CheckBox
    Friend WithEvents Label8 As Label
    Friend WithEvents cboCopies As ComboBox
    Friend WithEvents il16 As ImageList
End Class
