Public Class FrmAbout

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub CmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    Private Sub FrmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The whole label text becomes a single mailto link.
        LnkLblMail.Links.Add(0, LnkLblMail.Text.Length, "mailto:" & "contact@author.example")
        ' The designer texts hold "%1" placeholders that are filled here. If a placeholder is
        ' removed, Replace silently does nothing.
        LblProduct.Text = LblProduct.Text.Replace("%1", "CutToKey V1.2")
        LblDescription.Text = LblDescription.Text.Replace("%1", Environment.NewLine & "Déplace les fichiers sur des supports amovibles en optimisant l'utilisation de l'espace des disques.")
        LblAuthor.Text = LblAuthor.Text.Replace("%1", Environment.NewLine & "Jean Dupont" & Environment.NewLine & "Programmeur à ses heures perdues")
    End Sub

    Private Sub LnkLblMail_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LnkLblMail.LinkClicked
        ' Opens the mail link. Mono's shell execute never reaches xdg-open on Linux, so there it is
        ' called directly.
        Try
            Process.Start(CStr(e.Link.LinkData))
        Catch ex As System.ComponentModel.Win32Exception
            Process.Start("xdg-open", CStr(e.Link.LinkData))
        End Try
    End Sub
End Class
