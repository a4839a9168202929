<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddNoise
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chkEnableNoise = New System.Windows.Forms.CheckBox
        Me.nudStoN = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        CType(Me.nudStoN, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkEnableNoise
        '
        Me.chkEnableNoise.AutoSize = True
        Me.chkEnableNoise.Location = New System.Drawing.Point(12, 75)
        Me.chkEnableNoise.Name = "chkEnableNoise"
        Me.chkEnableNoise.Size = New System.Drawing.Size(89, 17)
        Me.chkEnableNoise.TabIndex = 0
        Me.chkEnableNoise.Text = "Enable Noise"
        Me.chkEnableNoise.UseVisualStyleBackColor = True
        '
        'nudStoN
        '
        Me.nudStoN.Location = New System.Drawing.Point(207, 74)
        Me.nudStoN.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.nudStoN.Minimum = New Decimal(New Integer() {20, 0, 0, -2147483648})
        Me.nudStoN.Name = "nudStoN"
        Me.nudStoN.Size = New System.Drawing.Size(53, 20)
        Me.nudStoN.TabIndex = 1
        Me.nudStoN.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(28, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(221, 63)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "This test function allows adding Gaussian noise (0 to 3 KHz) to the transmitted s" & _
            "ignal. Only used for testing. "
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(149, 76)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 18)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "S:N dB"
        '
        'AddNoise
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 119)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.nudStoN)
        Me.Controls.Add(Me.chkEnableNoise)
        Me.Name = "AddNoise"
        Me.Text = "Add Noise (testing only)"
        CType(Me.nudStoN, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkEnableNoise As System.Windows.Forms.CheckBox
    Friend WithEvents nudStoN As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
