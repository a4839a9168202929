<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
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
        Me.btnAddNoise = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnAddNoise
        '
        Me.btnAddNoise.Location = New System.Drawing.Point(12, 12)
        Me.btnAddNoise.Name = "btnAddNoise"
        Me.btnAddNoise.Size = New System.Drawing.Size(120, 26)
        Me.btnAddNoise.TabIndex = 0
        Me.btnAddNoise.Text = "Add Noise..."
        Me.btnAddNoise.UseVisualStyleBackColor = True
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 50)
        Me.Controls.Add(Me.btnAddNoise)
        Me.Name = "Main"
        Me.Text = "ARDOP_Win TNC"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnAddNoise As System.Windows.Forms.Button
End Class
