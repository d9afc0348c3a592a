' Dialog for choosing a manufacturing data template and a show-dialog option saved through
' SyroTec.XML. SW.bManufactoringDataOptions is True from Load until any close path resets it.
' SetTemplates must fill the combo box before GetSelectedTemplateFileName reads it.
Namespace SyroTec
Friend Class FrmManufactoringdata
    Inherits System.Windows.Forms.Form

    Private templatesList As ArrayList

    Private Sub CancelButton_Renamed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton_Renamed.Click
        SW.bManufactoringDataOptions = False

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub OKButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OKButton.Click
        Dim showDialogState As Boolean

        ' The stored option is the inverse of the check box: checked stores False.
        showDialogState = Not ShowManufacturingDataDialogCheckBox.Checked

        ' A failed save only shows a message; the dialog still closes with OK.
        If SyroTec.XML.SetManufactoringdataOptions(showDialogState) = False Then
            MsgBox(lang.getText("err_options"), MsgBoxStyle.OkOnly, msgboxHeadline)
        End If

        SW.bManufactoringDataOptions = False

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub


    Private Sub FrmManufactoringdata_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        SW.bManufactoringDataOptions = False
    End Sub

    Private Sub FrmManufactoringdata_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        SW.bManufactoringDataOptions = True
        InitForm()
    End Sub

    Private Sub InitForm()
        Me.Text = lang.getText("txt_ManufactoringDataOptionsDialog")
        TemplateSelectionLabel.Text = lang.getText("txt_TemplateSelectionLabel")
        ShowManufacturingDataDialogCheckBox.Text = lang.getText("txt_ShowManufactoringDataDialog")
        OKButton.Text = lang.getText("txt_OK")
        CancelButton_Renamed.Text = lang.getText("txt_Abbrechen")
    End Sub
    Public Sub SetTemplates(ByRef templatesArrayList As ArrayList)

        templatesList = templatesArrayList
        ' Items are appended without clearing, so a second call adds duplicates; an empty list
        ' makes the SelectedIndex assignment throw.
        For i = 0 To templatesList.Count - 1
            TemplateSelectionComboBox.Items.Add(templatesList(i))
        Next
        TemplateSelectionComboBox.SelectedIndex = 0
    End Sub

    Public Function GetSelectedTemplateFileName() As String
        ' TryCast gives Nothing for items of another type, and the GetFileName call on it then
        ' fails.
        Return (TryCast(TemplateSelectionComboBox.SelectedItem, ManufacturingDataComboBoxItem).GetFileName())
    End Function

End Class
End Namespace
