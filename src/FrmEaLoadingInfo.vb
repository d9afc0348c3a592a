' Shows the localized loading text when the form loads.
Namespace SyroTec
Public Class FrmEaLoadingInfo

    Private Sub FrmEaLoadingInfo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadingTextLabel.Text = lang.getText("txt_eaLoading")
    End Sub
End Class
End Namespace
