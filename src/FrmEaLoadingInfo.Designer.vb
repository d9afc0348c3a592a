Namespace SyroTec
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FrmEaLoadingInfo
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        Try
            If Disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(Disposing)
        End Try
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEaLoadingInfo))
        Me.Image1 = New System.Windows.Forms.PictureBox()
        Me.LoadingTextLabel = New System.Windows.Forms.Label()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Image1
        '
        Me.Image1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.Image = CType(resources.GetObject("Image1.Image"), System.Drawing.Image)
        Me.Image1.Location = New System.Drawing.Point(166, 12)
        Me.Image1.Name = "Image1"
        Me.Image1.Size = New System.Drawing.Size(168, 100)
        Me.Image1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.Image1.TabIndex = 23
        Me.Image1.TabStop = False
        '
        'LoadingTextLabel
        '
        Me.LoadingTextLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LoadingTextLabel.Location = New System.Drawing.Point(25, 130)
        Me.LoadingTextLabel.Name = "LoadingTextLabel"
        Me.LoadingTextLabel.Size = New System.Drawing.Size(450, 31)
        Me.LoadingTextLabel.TabIndex = 24
        Me.LoadingTextLabel.Text = "eAssistant wird gestartet."
        Me.LoadingTextLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FrmEaLoadingInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(494, 194)
        Me.ControlBox = False
        Me.Controls.Add(Me.LoadingTextLabel)
        Me.Controls.Add(Me.Image1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmEaLoadingInfo"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents Image1 As System.Windows.Forms.PictureBox
    Friend WithEvents LoadingTextLabel As System.Windows.Forms.Label
#End Region
End Class
End Namespace
