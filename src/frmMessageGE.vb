' Shows a message dialog whose title comes from msgboxHeadline and whose two labels are filled by
' setText. It keeps SW.bMessageGE True while it is open: loading sets the flag, and closing it by
' the OK button or any other way clears it.
Imports System.Windows.Forms

Namespace SyroTec
Friend Class frmMessageGE

    Private Sub frmMessageGE_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        SW.bMessageGE = False
    End Sub

    Private Sub frmMessageGE_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SW.bMessageGE = True
        Call initForm()
    End Sub

    Private Sub initForm()
        Me.Text = msgboxHeadline
        OKButton.Text = lang.getText("txt_OK")
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
        SW.bMessageGE = False
    End Sub

    Private Sub LinkLabelGearEngineer_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelGearEngineer.LinkClicked
        LinkLabelGearEngineer.LinkVisited = True
        ' Opens the link's page through the shell.
        System.Diagnostics.Process.Start("http://www.product-info.example")
    End Sub

    Public Sub setText(ByVal text1 As String, ByVal text2 As String)
        lblFertigung.Text = text1
        lblGE.Text = text2
    End Sub
End Class
End Namespace
