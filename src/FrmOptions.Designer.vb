Namespace SyroTec
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FrmOptions
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents AccuracyLabel As System.Windows.Forms.Label
    Friend WithEvents AccuracyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents UseToothCountCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ToothCountTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ShowSurfaceCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ManufactoringDataDialogCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton_Renamed As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AccuracyLabel = New System.Windows.Forms.Label()
        Me.AccuracyTextBox = New System.Windows.Forms.TextBox()
        Me.UseToothCountCheckBox = New System.Windows.Forms.CheckBox()
        Me.ToothCountTextBox = New System.Windows.Forms.TextBox()
        Me.ShowSurfaceCheckBox = New System.Windows.Forms.CheckBox()
        Me.ManufactoringDataDialogCheckBox = New System.Windows.Forms.CheckBox()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.CancelButton_Renamed = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.AccuracyLabel.Location = New System.Drawing.Point(12, 15)
        Me.AccuracyLabel.Size = New System.Drawing.Size(200, 20)
        Me.AccuracyTextBox.Location = New System.Drawing.Point(220, 12)
        Me.AccuracyTextBox.Size = New System.Drawing.Size(80, 20)
        Me.UseToothCountCheckBox.Location = New System.Drawing.Point(12, 42)
        Me.UseToothCountCheckBox.Size = New System.Drawing.Size(200, 20)
        Me.ToothCountTextBox.Location = New System.Drawing.Point(220, 42)
        Me.ToothCountTextBox.Size = New System.Drawing.Size(80, 20)
        Me.ShowSurfaceCheckBox.Location = New System.Drawing.Point(12, 72)
        Me.ShowSurfaceCheckBox.Size = New System.Drawing.Size(290, 20)
        Me.ManufactoringDataDialogCheckBox.Location = New System.Drawing.Point(12, 100)
        Me.ManufactoringDataDialogCheckBox.Size = New System.Drawing.Size(290, 20)
        Me.OKButton.Location = New System.Drawing.Point(144, 135)
        Me.OKButton.Size = New System.Drawing.Size(75, 25)
        Me.CancelButton_Renamed.Location = New System.Drawing.Point(225, 135)
        Me.CancelButton_Renamed.Size = New System.Drawing.Size(75, 25)
        Me.AcceptButton = Me.OKButton
        Me.CancelButton = Me.CancelButton_Renamed
        Me.ClientSize = New System.Drawing.Size(312, 172)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.AccuracyLabel, Me.AccuracyTextBox, Me.UseToothCountCheckBox, Me.ToothCountTextBox, Me.ShowSurfaceCheckBox, Me.ManufactoringDataDialogCheckBox, Me.OKButton, Me.CancelButton_Renamed})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmOptions"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
End Namespace
