<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInsertFromUrl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInsertFromUrl))
        Me.tbURL = New System.Windows.Forms.TextBox()
        Me.cboPageSize = New System.Windows.Forms.ComboBox()
        Me.cboPageOrientation = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbWidth = New System.Windows.Forms.TextBox()
        Me.tbHeight = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.optCurrentPage = New System.Windows.Forms.RadioButton()
        Me.cboPages = New System.Windows.Forms.ComboBox()
        Me.optCustomPage = New System.Windows.Forms.RadioButton()
        Me.optFirstPage = New System.Windows.Forms.RadioButton()
        Me.optLastPage = New System.Windows.Forms.RadioButton()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.pb = New System.Windows.Forms.ProgressBar()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbURL
        '
        Me.tbURL.Location = New System.Drawing.Point(12, 27)
        Me.tbURL.Name = "tbURL"
        Me.tbURL.Size = New System.Drawing.Size(510, 20)
        Me.tbURL.TabIndex = 1
        '
        'cboPageSize
        '
        Me.cboPageSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPageSize.FormattingEnabled = True
        Me.cboPageSize.Location = New System.Drawing.Point(15, 75)
        Me.cboPageSize.Name = "cboPageSize"
        Me.cboPageSize.Size = New System.Drawing.Size(193, 21)
        Me.cboPageSize.TabIndex = 3
        '
        'cboPageOrientation
        '
        Me.cboPageOrientation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPageOrientation.FormattingEnabled = True
        Me.cboPageOrientation.Location = New System.Drawing.Point(15, 125)
        Me.cboPageOrientation.Name = "cboPageOrientation"
        Me.cboPageOrientation.Size = New System.Drawing.Size(193, 21)
        Me.cboPageOrientation.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(12, 9)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(210, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "URL"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 59)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(196, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "PDF Page Size"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 109)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(196, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "PDF Page Orientation"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 165)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(196, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Web Page Width:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 215)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(196, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Web Page Height:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbWidth
        '
        Me.tbWidth.Location = New System.Drawing.Point(15, 181)
        Me.tbWidth.Name = "tbWidth"
        Me.tbWidth.Size = New System.Drawing.Size(193, 20)
        Me.tbWidth.TabIndex = 7
        '
        'tbHeight
        '
        Me.tbHeight.Location = New System.Drawing.Point(15, 231)
        Me.tbHeight.Name = "tbHeight"
        Me.tbHeight.Size = New System.Drawing.Size(193, 20)
        Me.tbHeight.TabIndex = 10
        '
        'Label5
        '
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label5.Location = New System.Drawing.Point(-18, 289)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(666, 1)
        Me.Label5.TabIndex = 14
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(412, 321)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(110, 32)
        Me.cmdCancel.TabIndex = 19
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSave.ImageKey = "(none)"
        Me.cmdSave.Location = New System.Drawing.Point(296, 321)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(110, 32)
        Me.cmdSave.TabIndex = 18
        Me.cmdSave.Text = "Insert"
        Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(12, 254)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(235, 13)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "(leave empty to auto detect)"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(216, 184)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(31, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "px"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(216, 234)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(31, 13)
        Me.Label9.TabIndex = 11
        Me.Label9.Text = "px"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.optCurrentPage)
        Me.GroupBox2.Controls.Add(Me.cboPages)
        Me.GroupBox2.Controls.Add(Me.optCustomPage)
        Me.GroupBox2.Controls.Add(Me.optFirstPage)
        Me.GroupBox2.Controls.Add(Me.optLastPage)
        Me.GroupBox2.Location = New System.Drawing.Point(270, 59)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(252, 208)
        Me.GroupBox2.TabIndex = 13
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Insert at Position"
        '
        'optCurrentPage
        '
        Me.optCurrentPage.AutoSize = True
        Me.optCurrentPage.Location = New System.Drawing.Point(16, 85)
        Me.optCurrentPage.Name = "optCurrentPage"
        Me.optCurrentPage.Size = New System.Drawing.Size(87, 17)
        Me.optCurrentPage.TabIndex = 2
        Me.optCurrentPage.TabStop = True
        Me.optCurrentPage.Text = "Current Page"
        Me.optCurrentPage.UseVisualStyleBackColor = True
        '
        'cboPages
        '
        Me.cboPages.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPages.FormattingEnabled = True
        Me.cboPages.Location = New System.Drawing.Point(16, 136)
        Me.cboPages.Name = "cboPages"
        Me.cboPages.Size = New System.Drawing.Size(173, 21)
        Me.cboPages.TabIndex = 4
        '
        'optCustomPage
        '
        Me.optCustomPage.AutoSize = True
        Me.optCustomPage.Checked = True
        Me.optCustomPage.Location = New System.Drawing.Point(16, 111)
        Me.optCustomPage.Name = "optCustomPage"
        Me.optCustomPage.Size = New System.Drawing.Size(88, 17)
        Me.optCustomPage.TabIndex = 3
        Me.optCustomPage.TabStop = True
        Me.optCustomPage.Text = "Custom Page"
        Me.optCustomPage.UseVisualStyleBackColor = True
        '
        'optFirstPage
        '
        Me.optFirstPage.AutoSize = True
        Me.optFirstPage.Location = New System.Drawing.Point(16, 30)
        Me.optFirstPage.Name = "optFirstPage"
        Me.optFirstPage.Size = New System.Drawing.Size(72, 17)
        Me.optFirstPage.TabIndex = 0
        Me.optFirstPage.TabStop = True
        Me.optFirstPage.Text = "First Page"
        Me.optFirstPage.UseVisualStyleBackColor = True
        '
        'optLastPage
        '
        Me.optLastPage.AutoSize = True
        Me.optLastPage.Location = New System.Drawing.Point(16, 57)
        Me.optLastPage.Name = "optLastPage"
        Me.optLastPage.Size = New System.Drawing.Size(73, 17)
        Me.optLastPage.TabIndex = 1
        Me.optLastPage.TabStop = True
        Me.optLastPage.Text = "Last Page"
        Me.optLastPage.UseVisualStyleBackColor = True
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'pb
        '
        Me.pb.Location = New System.Drawing.Point(0, 293)
        Me.pb.Name = "pb"
        Me.pb.Size = New System.Drawing.Size(535, 4)
        Me.pb.TabIndex = 15
        Me.pb.Visible = False
        '
        'lblWarning
        '
        Me.lblWarning.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(9, 311)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(276, 38)
        Me.lblWarning.TabIndex = 17
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCaption
        '
        Me.lblCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.Location = New System.Drawing.Point(9, 300)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(515, 13)
        Me.lblCaption.TabIndex = 16
        Me.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmInsertFromUrl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(536, 362)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.pb)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.tbHeight)
        Me.Controls.Add(Me.tbWidth)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cboPageOrientation)
        Me.Controls.Add(Me.cboPageSize)
        Me.Controls.Add(Me.tbURL)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInsertFromUrl"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Insert PDF from URL"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbURL As System.Windows.Forms.TextBox
    Friend WithEvents cboPageSize As System.Windows.Forms.ComboBox
    Friend WithEvents cboPageOrientation As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbWidth As System.Windows.Forms.TextBox
    Friend WithEvents tbHeight As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents optCurrentPage As System.Windows.Forms.RadioButton
    Friend WithEvents cboPages As System.Windows.Forms.ComboBox
    Friend WithEvents optCustomPage As System.Windows.Forms.RadioButton
    Friend WithEvents optFirstPage As System.Windows.Forms.RadioButton
    Friend WithEvents optLastPage As System.Windows.Forms.RadioButton
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents pb As System.Windows.Forms.ProgressBar
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents TT As System.Windows.Forms.ToolTip
End Class
