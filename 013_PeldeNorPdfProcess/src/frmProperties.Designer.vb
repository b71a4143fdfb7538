<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProperties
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
		Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Allow Printing")
		Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Allow Changes")
		Dim ListViewItem3 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Allow Copying of Text, Images and other contents")
		Dim ListViewItem4 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Allow Annotations")
		Dim ListViewItem5 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Allow Assembly")
		Dim ListViewItem6 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Allow Content copying for Accessibility")
		Dim ListViewItem7 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Allow filling of form fields")
		Dim ListViewItem8 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Allow Quality Print")
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProperties))
		Me.lvPermissions = New System.Windows.Forms.ListView()
		Me.colPermission = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.colValue = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.SuspendLayout()
		'
		'lvPermissions
		'
		Me.lvPermissions.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colPermission, Me.colValue})
		Me.lvPermissions.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lvPermissions.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1, ListViewItem2, ListViewItem3, ListViewItem4, ListViewItem5, ListViewItem6, ListViewItem7, ListViewItem8})
		Me.lvPermissions.Location = New System.Drawing.Point(0, 0)
		Me.lvPermissions.Name = "lvPermissions"
		Me.lvPermissions.Size = New System.Drawing.Size(500, 276)
		Me.lvPermissions.TabIndex = 0
		Me.lvPermissions.UseCompatibleStateImageBehavior = False
		Me.lvPermissions.View = System.Windows.Forms.View.Details
		'
		'colPermission
		'
		Me.colPermission.Text = "Permission"
		Me.colPermission.Width = 266
		'
		'colValue
		'
		Me.colValue.Text = ""
		Me.colValue.Width = 182
		'
		'frmProperties
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(500, 276)
		Me.Controls.Add(Me.lvPermissions)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmProperties"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "PDF Permissons"
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents lvPermissions As System.Windows.Forms.ListView
	Friend WithEvents colPermission As System.Windows.Forms.ColumnHeader
	Friend WithEvents colValue As System.Windows.Forms.ColumnHeader
End Class
