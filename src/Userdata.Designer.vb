Namespace SyroTec
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class Userdata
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
    Friend WithEvents UserLabel As System.Windows.Forms.Label
    Friend WithEvents UserTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PermanentCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton_Renamed As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.UserLabel = New System.Windows.Forms.Label()
        Me.UserTextBox = New System.Windows.Forms.TextBox()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.PasswordTextBox = New System.Windows.Forms.TextBox()
        Me.PermanentCheckBox = New System.Windows.Forms.CheckBox()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.CancelButton_Renamed = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.UserLabel.Location = New System.Drawing.Point(12, 15)
        Me.UserLabel.Size = New System.Drawing.Size(100, 20)
        Me.UserTextBox.Location = New System.Drawing.Point(120, 12)
        Me.UserTextBox.Size = New System.Drawing.Size(180, 20)
        Me.PasswordLabel.Location = New System.Drawing.Point(12, 45)
        Me.PasswordLabel.Size = New System.Drawing.Size(100, 20)
        Me.PasswordTextBox.Location = New System.Drawing.Point(120, 42)
        Me.PasswordTextBox.Size = New System.Drawing.Size(180, 20)
        Me.PasswordTextBox.PasswordChar = "*"c
        Me.PermanentCheckBox.Location = New System.Drawing.Point(12, 72)
        Me.PermanentCheckBox.Size = New System.Drawing.Size(290, 20)
        Me.OKButton.Location = New System.Drawing.Point(144, 105)
        Me.OKButton.Size = New System.Drawing.Size(75, 25)
        Me.CancelButton_Renamed.Location = New System.Drawing.Point(225, 105)
        Me.CancelButton_Renamed.Size = New System.Drawing.Size(75, 25)
        Me.AcceptButton = Me.OKButton
        Me.CancelButton = Me.CancelButton_Renamed
        Me.ClientSize = New System.Drawing.Size(312, 142)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.UserLabel, Me.UserTextBox, Me.PasswordLabel, Me.PasswordTextBox, Me.PermanentCheckBox, Me.OKButton, Me.CancelButton_Renamed})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Userdata"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
End Namespace
