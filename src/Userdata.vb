Namespace SyroTec
''' <summary>
''' Takes the user name and password for the calculation platform, for this session or kept in the
''' settings. SW.bUserdata is True while it is open.
''' </summary>
Friend Class Userdata

    Private Sub Userdata_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SW.bUserdata = True
        Me.Text = lang.getText("MnuUserdata")
        UserLabel.Text = lang.getText("txt_username")
        PasswordLabel.Text = lang.getText("txt_password")
        PermanentCheckBox.Text = lang.getText("txt_savePermanent")
        OKButton.Text = lang.getText("txt_OK")
        CancelButton_Renamed.Text = lang.getText("txt_Abbrechen")
        ' The boxes start from whatever user and password hold when the form opens, so the current
        ' values show for editing.
        UserTextBox.Text = user
        PasswordTextBox.Text = password
    End Sub

    Private Sub Userdata_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' FormClosed runs on every way out (OK, Cancel or the window's close box), so the flag is
        ' reset however the form ends.
        SW.bUserdata = False
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' Only a True result from XML.SetUserData closes the form; on False the message shows and
        ' the form stays open with the entries kept for another try.
        If XML.SetUserData(UserTextBox.Text, PasswordTextBox.Text, PermanentCheckBox.Checked) Then
            Me.Close()
        Else
            MsgBox(lang.getText("err_options"), MsgBoxStyle.OkOnly, msgboxHeadline)
        End If
    End Sub

    Private Sub CancelButton_Renamed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton_Renamed.Click
        ' Cancel never calls XML.SetUserData, so nothing typed here is stored.
        Me.Close()
    End Sub
End Class
End Namespace
