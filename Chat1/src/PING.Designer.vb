<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PING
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
        Me.btnPINGRecentCallsigns = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbRecent = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.nudRepeat = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtCallsign = New System.Windows.Forms.TextBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnPINGCallsign = New System.Windows.Forms.Button()
        CType(Me.nudRepeat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnPINGRecentCallsigns
        '
        Me.btnPINGRecentCallsigns.Location = New System.Drawing.Point(214, 47)
        Me.btnPINGRecentCallsigns.Name = "btnPINGRecentCallsigns"
        Me.btnPINGRecentCallsigns.Size = New System.Drawing.Size(144, 26)
        Me.btnPINGRecentCallsigns.TabIndex = 375
        Me.btnPINGRecentCallsigns.Text = "PING Recent Call signs"
        Me.btnPINGRecentCallsigns.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 54)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(91, 13)
        Me.Label1.TabIndex = 374
        Me.Label1.Text = "Recent call signs:"
        '
        'cmbRecent
        '
        Me.cmbRecent.FormattingEnabled = True
        Me.cmbRecent.Location = New System.Drawing.Point(107, 51)
        Me.cmbRecent.Name = "cmbRecent"
        Me.cmbRecent.Size = New System.Drawing.Size(84, 21)
        Me.cmbRecent.TabIndex = 373
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(99, 98)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(50, 13)
        Me.Label3.TabIndex = 370
        Me.Label3.Text = "Repeats:"
        '
        'nudRepeat
        '
        Me.nudRepeat.Location = New System.Drawing.Point(152, 96)
        Me.nudRepeat.Maximum = New Decimal(New Integer() {15, 0, 0, 0})
        Me.nudRepeat.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudRepeat.Name = "nudRepeat"
        Me.nudRepeat.Size = New System.Drawing.Size(40, 20)
        Me.nudRepeat.TabIndex = 369
        Me.nudRepeat.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(19, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 13)
        Me.Label2.TabIndex = 368
        Me.Label2.Text = "Target call sign:"
        '
        'txtCallsign
        '
        Me.txtCallsign.Location = New System.Drawing.Point(107, 12)
        Me.txtCallsign.Name = "txtCallsign"
        Me.txtCallsign.Size = New System.Drawing.Size(84, 20)
        Me.txtCallsign.TabIndex = 367
        Me.txtCallsign.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(214, 93)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(52, 26)
        Me.btnCancel.TabIndex = 366
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnPINGCallsign
        '
        Me.btnPINGCallsign.Location = New System.Drawing.Point(221, 8)
        Me.btnPINGCallsign.Name = "btnPINGCallsign"
        Me.btnPINGCallsign.Size = New System.Drawing.Size(144, 26)
        Me.btnPINGCallsign.TabIndex = 365
        Me.btnPINGCallsign.Text = "PING Target Call sign"
        Me.btnPINGCallsign.UseVisualStyleBackColor = True
        '
        'PING
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(377, 144)
        Me.Controls.Add(Me.btnPINGRecentCallsigns)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbRecent)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.nudRepeat)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtCallsign)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnPINGCallsign)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PING"
        Me.Text = "PING"
        CType(Me.nudRepeat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnPINGRecentCallsigns As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbRecent As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents nudRepeat As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtCallsign As System.Windows.Forms.TextBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnPINGCallsign As System.Windows.Forms.Button
End Class
