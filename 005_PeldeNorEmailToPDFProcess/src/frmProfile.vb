''' <summary>
''' The editor of a watermark, security or Bates profile: the file TemplateNameToEdit with the
''' profile's extension in the templates folder, its fields shown in a property grid and written
''' back by Save.
''' </summary>
Public MustInherit Class frmProfile
    Inherits System.Windows.Forms.Form

    Public TemplateNameToEdit As String = ""
    Private ReadOnly strExtension As String
    Private WithEvents pgProfile As New PropertyGrid With {.Dock = DockStyle.Fill, .ToolbarVisible = False, .PropertySort = PropertySort.NoSort}
    Private WithEvents cmdSave As New Button With {.Text = "Save", .Dock = DockStyle.Bottom}

    Protected Sub New(ByVal strTitle As String, ByVal strProfileExtension As String)
        Text = strTitle
        strExtension = strProfileExtension
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(460, 420)
        Controls.Add(pgProfile)
        Controls.Add(cmdSave)
    End Sub

    Protected MustOverride Function LoadProfile(ByVal strTemplatePath As String) As Object

    Private ReadOnly Property TemplatePath As String
        Get
            Return fncClearEndSlash(mSecurityWatermark.GetTemplatesFolder()) & "\" & TemplateNameToEdit & strExtension
        End Get
    End Property

    Private Sub frmProfile_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Text = Text & " - " & TemplateNameToEdit
        pgProfile.SelectedObject = LoadProfile(TemplatePath)
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSave.Click
        mSecurityWatermark.SaveTemplate(TemplatePath, pgProfile.SelectedObject)
        DialogResult = DialogResult.OK
    End Sub
End Class

Public Class frmWatermark
    Inherits frmProfile

    Public Sub New()
        MyBase.New("Watermark profile", mSecurityWatermark.CONST_WATERMARK_TEMPLATE_EXTENSION)
    End Sub

    Protected Overrides Function LoadProfile(ByVal strTemplatePath As String) As Object
        Return LoadTemplateWatermark(strTemplatePath)
    End Function
End Class

Public Class frmSecurity
    Inherits frmProfile

    Public Sub New()
        MyBase.New("Security profile", mSecurityWatermark.CONST_SECURITY_TEMPLATE_EXTENSION)
    End Sub

    Protected Overrides Function LoadProfile(ByVal strTemplatePath As String) As Object
        Return LoadTemplateSecurity(strTemplatePath)
    End Function
End Class

Public Class frmBates
    Inherits frmProfile

    Public Sub New()
        MyBase.New("Bates profile", mSecurityWatermark.CONST_BATES_TEMPLATE_EXTENSION)
    End Sub

    Protected Overrides Function LoadProfile(ByVal strTemplatePath As String) As Object
        Return LoadTemplateBates(strTemplatePath)
    End Function
End Class
