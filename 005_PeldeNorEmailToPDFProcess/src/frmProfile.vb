''' <summary>
''' The editor of a watermark, security or Bates profile: the file TemplateNameToEdit with the
''' profile's extension in the templates folder, its fields shown in a property grid and written
''' back by Save.
''' </summary>
Public Class frmProfile
    Inherits System.Windows.Forms.Form

    Public TemplateNameToEdit As String = ""
    Private ReadOnly strExtension As String
    Private ReadOnly fncLoadProfile As Func(Of String, Object)
    Private WithEvents pgProfile As New PropertyGrid With {.Dock = DockStyle.Fill, .ToolbarVisible = False, .PropertySort = PropertySort.NoSort}
    Private WithEvents cmdSave As New Button With {.Text = "Save", .Dock = DockStyle.Bottom}

    Protected Sub New(ByVal strTitle As String, ByVal strProfileExtension As String, ByVal fncLoad As Func(Of String, Object))
        Text = strTitle
        strExtension = strProfileExtension
        fncLoadProfile = fncLoad
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(460, 420)
        Controls.Add(pgProfile)
        Controls.Add(cmdSave)
    End Sub

    Private ReadOnly Property TemplatePath As String
        Get
            Return fncClearEndSlash(mSecurityWatermark.GetTemplatesFolder()) & "\" & TemplateNameToEdit & strExtension
        End Get
    End Property

    Private Sub frmProfile_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Text = Text & " - " & TemplateNameToEdit
        pgProfile.SelectedObject = fncLoadProfile(TemplatePath)
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSave.Click
        mSecurityWatermark.SaveTemplate(TemplatePath, pgProfile.SelectedObject)
        DialogResult = DialogResult.OK
    End Sub
End Class

Public Class frmWatermark : Inherits frmProfile
    Public Sub New()
        MyBase.New("Watermark profile", mSecurityWatermark.CONST_WATERMARK_TEMPLATE_EXTENSION, Function(strPath) LoadTemplateWatermark(strPath))
    End Sub
End Class

Public Class frmSecurity : Inherits frmProfile
    Public Sub New()
        MyBase.New("Security profile", mSecurityWatermark.CONST_SECURITY_TEMPLATE_EXTENSION, Function(strPath) LoadTemplateSecurity(strPath))
    End Sub
End Class

Public Class frmBates : Inherits frmProfile
    Public Sub New()
        MyBase.New("Bates profile", mSecurityWatermark.CONST_BATES_TEMPLATE_EXTENSION, Function(strPath) LoadTemplateBates(strPath))
    End Sub
End Class
