<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ARQCall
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
        Me.components = New System.ComponentModel.Container
        Me.btnCallCallsign = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.txtCallsign = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.nudRepeat = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmbBandwidth = New System.Windows.Forms.ComboBox
        Me.cmbRecent = New System.Windows.Forms.ComboBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnCallRecentCallsigns = New System.Windows.Forms.Button
        CType(Me.nudRepeat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCallCallsign
        '
        Me.btnCallCallsign.Location = New System.Drawing.Point(210, 12)
        Me.btnCallCallsign.Name = "btnCallCallsign"
        Me.btnCallCallsign.Size = New System.Drawing.Size(144, 26)
        Me.btnCallCallsign.TabIndex = 2
        Me.btnCallCallsign.Text = "Call Target Call sign"
        Me.btnCallCallsign.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(301, 103)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(52, 26)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtCallsign
        '
        Me.txtCallsign.Location = New System.Drawing.Point(103, 16)
        Me.txtCallsign.Name = "txtCallsign"
        Me.txtCallsign.Size = New System.Drawing.Size(84, 20)
        Me.txtCallsign.TabIndex = 4
        Me.txtCallsign.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Target call sign:"
        '
        'nudRepeat
        '
        Me.nudRepeat.Location = New System.Drawing.Point(243, 106)
        Me.nudRepeat.Maximum = New Decimal(New Integer() {15, 0, 0, 0})
        Me.nudRepeat.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.nudRepeat.Name = "nudRepeat"
        Me.nudRepeat.Size = New System.Drawing.Size(40, 20)
        Me.nudRepeat.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.nudRepeat, "Number of repeats (~3 seconds/repeat)")
        Me.nudRepeat.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(190, 108)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(50, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Repeats:"
        '
        'cmbBandwidth
        '
        Me.cmbBandwidth.FormattingEnabled = True
        Me.cmbBandwidth.Items.AddRange(New Object() {"200MAX", "500MAX", "1000MAX", "2000MAX", "200FORCED", "500FORCED", "1000FORCED", "2000FORCED"})
        Me.cmbBandwidth.Location = New System.Drawing.Point(102, 105)
        Me.cmbBandwidth.Name = "cmbBandwidth"
        Me.cmbBandwidth.Size = New System.Drawing.Size(81, 21)
        Me.cmbBandwidth.TabIndex = 361
        Me.ToolTip1.SetToolTip(Me.cmbBandwidth, "Sets the highest bandwidth this station will use (MAX) or the forced session band" & _
                "width (FORCED). ")
        '
        'cmbRecent
        '
        Me.cmbRecent.FormattingEnabled = True
        Me.cmbRecent.Location = New System.Drawing.Point(103, 55)
        Me.cmbRecent.Name = "cmbRecent"
        Me.cmbRecent.Size = New System.Drawing.Size(84, 21)
        Me.cmbRecent.TabIndex = 362
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(14, 110)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(86, 13)
        Me.Label11.TabIndex = 360
        Me.Label11.Text = "ARQ Bandwidth:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 58)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(91, 13)
        Me.Label1.TabIndex = 363
        Me.Label1.Text = "Recent call signs:"
        '
        'btnCallRecentCallsigns
        '
        Me.btnCallRecentCallsigns.Location = New System.Drawing.Point(210, 51)
        Me.btnCallRecentCallsigns.Name = "btnCallRecentCallsigns"
        Me.btnCallRecentCallsigns.Size = New System.Drawing.Size(144, 26)
        Me.btnCallRecentCallsigns.TabIndex = 364
        Me.btnCallRecentCallsigns.Text = "Call  CQ/Recent Call signs"
        Me.btnCallRecentCallsigns.UseVisualStyleBackColor = True
        '
        'ARQCall
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(365, 142)
        Me.Controls.Add(Me.btnCallRecentCallsigns)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbRecent)
        Me.Controls.Add(Me.cmbBandwidth)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.nudRepeat)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtCallsign)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnCallCallsign)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ARQCall"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ARQ Call"
        CType(Me.nudRepeat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCallCallsign As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtCallsign As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents nudRepeat As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbBandwidth As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cmbRecent As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCallRecentCallsigns As System.Windows.Forms.Button

End Class
