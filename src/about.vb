Namespace SyroTec
''' <summary>
''' Shows the add-in's version, release and copyright. SW.bAbout is True while it is open.
''' </summary>
Friend Class about

    Private Sub about_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SW.bAbout = True
        Me.Text = lang.getText("MnuAbout")
        TitleLabel.Text = msgboxHeadline
        VersionLabel.Text = version & " (" & release & ")"
        CopyrightLabel.Text = "Copyright " & copyright
        OKButton.Text = lang.getText("txt_OK")
    End Sub

    Private Sub about_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        SW.bAbout = False
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub
End Class
End Namespace
