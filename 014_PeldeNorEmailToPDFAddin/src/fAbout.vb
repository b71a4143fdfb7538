' Fills the About dialog from the assembly info and the add-in's licence flags, and closes the
' dialog or opens the company link on request.
Imports PeldeNor.EmailToPDFHelper

Partial Public Class fAbout

    Private Sub fAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = LANG_ABOUT
        LabelProductName.Text = My.Application.Info.ProductName
        LabelVersion.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
        LabelVersion.Text = "Build " & fncAppVersion()
        LabelCopyright.Text = My.Application.Info.Copyright
        TextBoxDescription.Text = My.Application.Info.Description

        ' The registration labels show only outside domain deploy mode, with the registered email
        ' or "[Evaluation]" when none is stored. The enterprise check below runs last and hides
        ' both labels whatever this branch set.
        If blnDomainDeployMode = False Then
            lblregisteredName.Visible = True
            lblRegisteredlabel.Visible = True
            If strRegisteredEmail <> "" Then
                lblregisteredName.Text = strRegisteredEmail
            Else
                lblregisteredName.Text = "[Evaluation]"
            End If
        Else
            lblregisteredName.Visible = False
            lblRegisteredlabel.Visible = False
        End If

        If IsEnterpriseLicense Then
            lblregisteredName.Visible = False
            lblRegisteredlabel.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' OK only closes the form; nothing on it is saved.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        CompanyUrl()
    End Sub
End Class
