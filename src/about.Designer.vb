Namespace SyroTec
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class about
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
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents CopyrightLabel As System.Windows.Forms.Label
    Friend WithEvents OKButton As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.CopyrightLabel = New System.Windows.Forms.Label()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.TitleLabel.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.TitleLabel.Location = New System.Drawing.Point(12, 12)
        Me.TitleLabel.Size = New System.Drawing.Size(300, 24)
        Me.VersionLabel.Location = New System.Drawing.Point(12, 44)
        Me.VersionLabel.Size = New System.Drawing.Size(300, 20)
        Me.CopyrightLabel.Location = New System.Drawing.Point(12, 68)
        Me.CopyrightLabel.Size = New System.Drawing.Size(300, 20)
        Me.OKButton.Location = New System.Drawing.Point(237, 100)
        Me.OKButton.Size = New System.Drawing.Size(75, 25)
        Me.AcceptButton = Me.OKButton
        Me.ClientSize = New System.Drawing.Size(324, 137)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TitleLabel, Me.VersionLabel, Me.CopyrightLabel, Me.OKButton})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "about"
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
