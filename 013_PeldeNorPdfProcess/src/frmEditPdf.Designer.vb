<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditPdf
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
        Me.components = New System.ComponentModel.Container()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lvPages = New System.Windows.Forms.ListView()
        Me.ilPages = New System.Windows.Forms.ImageList(Me.components)
        Me.panelButtons = New System.Windows.Forms.Panel()
        Me.cmdMoveUp = New System.Windows.Forms.Button()
        Me.cmdMoveDown = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdInsertFiles = New System.Windows.Forms.Button()
        Me.cmdInsertUrl = New System.Windows.Forms.Button()
        Me.cmdProperties = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.panelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.Gray
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Padding = New System.Windows.Forms.Padding(8, 6, 0, 0)
        Me.lblTitle.Size = New System.Drawing.Size(624, 30)
        Me.lblTitle.TabIndex = 0
        '
        'lvPages
        '
        Me.lvPages.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.lvPages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvPages.HideSelection = False
        Me.lvPages.LargeImageList = Me.ilPages
        Me.lvPages.Name = "lvPages"
        Me.lvPages.TabIndex = 1
        Me.lvPages.UseCompatibleStateImageBehavior = False
        '
        'ilPages
        '
        Me.ilPages.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.ilPages.ImageSize = New System.Drawing.Size(64, 90)
        '
        'panelButtons
        '
        Me.panelButtons.Controls.Add(Me.cmdMoveUp)
        Me.panelButtons.Controls.Add(Me.cmdMoveDown)
        Me.panelButtons.Controls.Add(Me.cmdDelete)
        Me.panelButtons.Controls.Add(Me.cmdInsertFiles)
        Me.panelButtons.Controls.Add(Me.cmdInsertUrl)
        Me.panelButtons.Controls.Add(Me.cmdProperties)
        Me.panelButtons.Controls.Add(Me.cmdSave)
        Me.panelButtons.Controls.Add(Me.cmdExit)
        Me.panelButtons.Dock = System.Windows.Forms.DockStyle.Right
        Me.panelButtons.Name = "panelButtons"
        Me.panelButtons.Size = New System.Drawing.Size(150, 411)
        Me.panelButtons.TabIndex = 2
        '
        'cmdMoveUp
        '
        Me.cmdMoveUp.Location = New System.Drawing.Point(8, 8)
        Me.cmdMoveUp.Name = "cmdMoveUp"
        Me.cmdMoveUp.Size = New System.Drawing.Size(134, 26)
        Me.cmdMoveUp.TabIndex = 0
        Me.cmdMoveUp.Text = "Move Up"
        '
        'cmdMoveDown
        '
        Me.cmdMoveDown.Location = New System.Drawing.Point(8, 40)
        Me.cmdMoveDown.Name = "cmdMoveDown"
        Me.cmdMoveDown.Size = New System.Drawing.Size(134, 26)
        Me.cmdMoveDown.TabIndex = 1
        Me.cmdMoveDown.Text = "Move Down"
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(8, 72)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(134, 26)
        Me.cmdDelete.TabIndex = 2
        Me.cmdDelete.Text = "Delete"
        '
        'cmdInsertFiles
        '
        Me.cmdInsertFiles.Location = New System.Drawing.Point(8, 104)
        Me.cmdInsertFiles.Name = "cmdInsertFiles"
        Me.cmdInsertFiles.Size = New System.Drawing.Size(134, 26)
        Me.cmdInsertFiles.TabIndex = 3
        Me.cmdInsertFiles.Text = "Insert Documents ..."
        '
        'cmdInsertUrl
        '
        Me.cmdInsertUrl.Location = New System.Drawing.Point(8, 136)
        Me.cmdInsertUrl.Name = "cmdInsertUrl"
        Me.cmdInsertUrl.Size = New System.Drawing.Size(134, 26)
        Me.cmdInsertUrl.TabIndex = 4
        Me.cmdInsertUrl.Text = "Insert Web Page ..."
        '
        'cmdProperties
        '
        Me.cmdProperties.Location = New System.Drawing.Point(8, 168)
        Me.cmdProperties.Name = "cmdProperties"
        Me.cmdProperties.Size = New System.Drawing.Size(134, 26)
        Me.cmdProperties.TabIndex = 5
        Me.cmdProperties.Text = "Permissions ..."
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(8, 345)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(134, 26)
        Me.cmdSave.TabIndex = 6
        Me.cmdSave.Text = "Save"
        '
        'cmdExit
        '
        Me.cmdExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdExit.Location = New System.Drawing.Point(8, 377)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(134, 26)
        Me.cmdExit.TabIndex = 7
        Me.cmdExit.Text = "Exit"
        '
        'frmEditPdf
        '
        Me.CancelButton = Me.cmdExit
        Me.ClientSize = New System.Drawing.Size(624, 441)
        Me.Controls.Add(Me.lvPages)
        Me.Controls.Add(Me.panelButtons)
        Me.Controls.Add(Me.lblTitle)
        Me.Name = "frmEditPdf"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Organize PDF Pages"
        Me.panelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lvPages As System.Windows.Forms.ListView
    Friend WithEvents ilPages As System.Windows.Forms.ImageList
    Friend WithEvents panelButtons As System.Windows.Forms.Panel
    Friend WithEvents cmdMoveUp As System.Windows.Forms.Button
    Friend WithEvents cmdMoveDown As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdInsertFiles As System.Windows.Forms.Button
    Friend WithEvents cmdInsertUrl As System.Windows.Forms.Button
    Friend WithEvents cmdProperties As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
End Class
