<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBookmarks
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBookmarks))
        Me.tvBookmarks = New System.Windows.Forms.TreeView()
        Me.chkFirstLevelOnly = New System.Windows.Forms.CheckBox()
        Me.il16 = New System.Windows.Forms.ImageList(Me.components)
        Me.cbApply = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'tvBookmarks
        '
        Me.tvBookmarks.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvBookmarks.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.tvBookmarks.ImageIndex = 0
        Me.tvBookmarks.ImageList = Me.il16
        Me.tvBookmarks.Location = New System.Drawing.Point(12, 46)
        Me.tvBookmarks.Name = "tvBookmarks"
        Me.tvBookmarks.SelectedImageIndex = 0
        Me.tvBookmarks.Size = New System.Drawing.Size(494, 555)
        Me.tvBookmarks.TabIndex = 2
        '
        'chkFirstLevelOnly
        '
        Me.chkFirstLevelOnly.AutoSize = True
        Me.chkFirstLevelOnly.Location = New System.Drawing.Point(12, 10)
        Me.chkFirstLevelOnly.Name = "chkFirstLevelOnly"
        Me.chkFirstLevelOnly.Size = New System.Drawing.Size(124, 17)
        Me.chkFirstLevelOnly.TabIndex = 0
        Me.chkFirstLevelOnly.Text = "Split at first level only"
        Me.chkFirstLevelOnly.UseVisualStyleBackColor = True
        '
        'il16
        '
        Me.il16.ImageStream = CType(resources.GetObject("il16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.il16.TransparentColor = System.Drawing.Color.Transparent
        Me.il16.Images.SetKeyName(0, "bookmark")
        Me.il16.Images.SetKeyName(1, "attachment")
        '
        'cbApply
        '
        Me.cbApply.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbApply.Location = New System.Drawing.Point(161, 4)
        Me.cbApply.Name = "cbApply"
        Me.cbApply.Size = New System.Drawing.Size(95, 26)
        Me.cbApply.TabIndex = 1
        Me.cbApply.Text = "Apply"
        Me.cbApply.UseVisualStyleBackColor = True
        '
        'frmBookmarks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(515, 606)
        Me.Controls.Add(Me.cbApply)
        Me.Controls.Add(Me.chkFirstLevelOnly)
        Me.Controls.Add(Me.tvBookmarks)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBookmarks"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Bookmarks"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tvBookmarks As System.Windows.Forms.TreeView
    Friend WithEvents chkFirstLevelOnly As System.Windows.Forms.CheckBox
    Friend WithEvents il16 As System.Windows.Forms.ImageList
    Friend WithEvents cbApply As System.Windows.Forms.Button
End Class
