Namespace SyroTec
''' <summary>
''' Edits the accuracy, the tooth count of the patterns, the surfaces of bevel gears and whether the
''' template dialog for manufacturing data is shown. SW.bOptions is True while it is open.
''' </summary>
Friend Class FrmOptions

    ''' <summary>
    ''' Load first raises the open flag, then sets every caption from the language texts, then fills
    ''' the controls from the current option values, so the form always opens showing the settings
    ''' in force.
    ''' </summary>
    Private Sub FrmOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SW.bOptions = True
        Me.Text = lang.getText("MnuOptions")
        AccuracyLabel.Text = lang.getText("txt_accuracy")
        UseToothCountCheckBox.Text = lang.getText("txt_useToothCount")
        ShowSurfaceCheckBox.Text = lang.getText("txt_showSurface")
        ManufactoringDataDialogCheckBox.Text = lang.getText("txt_ManufactoringDataDialogOption")
        OKButton.Text = lang.getText("txt_OK")
        CancelButton_Renamed.Text = lang.getText("txt_Abbrechen")

        AccuracyTextBox.Text = CStr(accuracy)
        UseToothCountCheckBox.Checked = useToothCount
        ToothCountTextBox.Text = CStr(toothCount)
        ShowSurfaceCheckBox.Checked = showSurface
        ManufactoringDataDialogCheckBox.Checked = showManufactoringdataDialog
    End Sub

    ''' <summary>
    ''' FormClosed runs on every way the form closes (OK, Cancel or the window's close box), so the
    ''' open flag is lowered in each case.
    ''' </summary>
    Private Sub FrmOptions_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        SW.bOptions = False
    End Sub

    ''' <summary>
    ''' The form closes only when both calls return True. Plain And evaluates both calls, so
    ''' SetManufactoringdataOptions runs even when SetOptions fails. On failure the error text is
    ''' shown and the form stays open for correction. connectionType has no control here and is
    ''' passed on unchanged.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        If XML.SetOptions(AccuracyTextBox.Text, ToothCountTextBox.Text, connectionType, UseToothCountCheckBox.Checked, ShowSurfaceCheckBox.Checked) And XML.SetManufactoringdataOptions(ManufactoringDataDialogCheckBox.Checked) Then
            Me.Close()
        Else
            MsgBox(lang.getText("err_options"), MsgBoxStyle.OkOnly, msgboxHeadline)
        End If
    End Sub

    ''' <summary>
    ''' Cancel closes without saving, so the edited values are dropped.
    ''' </summary>
    Private Sub CancelButton_Renamed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton_Renamed.Click
        Me.Close()
    End Sub
End Class
End Namespace
