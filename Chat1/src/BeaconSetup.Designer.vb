<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BeaconSetup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BeaconSetup))
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtFECBeacon = New System.Windows.Forms.TextBox
        Me.nudBeaconInterval = New System.Windows.Forms.NumericUpDown
        Me.chkBeacon = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnUpdate = New System.Windows.Forms.Button
        Me.btnAbandon = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnHelp = New System.Windows.Forms.Button
        Me.Ipport1 = New nsoftware.IPWorks.Ipport(Me.components)
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        CType(Me.nudBeaconInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(24, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(558, 49)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Beacons can be useful in establishing connections and making measurements especia" & _
            "lly when operating unattended. However beacons on HF should be use with caution " & _
            "to limit interference. "
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtFECBeacon
        '
        Me.txtFECBeacon.BackColor = System.Drawing.SystemColors.Window
        Me.txtFECBeacon.Location = New System.Drawing.Point(38, 171)
        Me.txtFECBeacon.Name = "txtFECBeacon"
        Me.txtFECBeacon.Size = New System.Drawing.Size(518, 20)
        Me.txtFECBeacon.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.txtFECBeacon, "Enter FEC mode beacon text.  Will be preceeded by ID frame with Gridsquare")
        '
        'nudBeaconInterval
        '
        Me.nudBeaconInterval.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.nudBeaconInterval.Location = New System.Drawing.Point(434, 125)
        Me.nudBeaconInterval.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.nudBeaconInterval.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.nudBeaconInterval.Name = "nudBeaconInterval"
        Me.nudBeaconInterval.Size = New System.Drawing.Size(40, 20)
        Me.nudBeaconInterval.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.nudBeaconInterval, "Average beacon interval (+/- 10%)")
        Me.nudBeaconInterval.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'chkBeacon
        '
        Me.chkBeacon.AutoSize = True
        Me.chkBeacon.Location = New System.Drawing.Point(92, 127)
        Me.chkBeacon.Name = "chkBeacon"
        Me.chkBeacon.Size = New System.Drawing.Size(99, 17)
        Me.chkBeacon.TabIndex = 3
        Me.chkBeacon.Text = "Enable Beacon"
        Me.ToolTip1.SetToolTip(Me.chkBeacon, "Check to enable beacon")
        Me.chkBeacon.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(257, 127)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(173, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Average Beacon Interval (minutes):"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(64, 156)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(422, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Beacon text 64 characters max. ,  (~20 sec with FEC Rpt1 and 4FSK, 200Hz BW mode)" & _
            ""
        '
        'btnUpdate
        '
        Me.btnUpdate.BackColor = System.Drawing.Color.LightSalmon
        Me.btnUpdate.Location = New System.Drawing.Point(462, 202)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(120, 29)
        Me.btnUpdate.TabIndex = 7
        Me.btnUpdate.Text = "Update"
        Me.ToolTip1.SetToolTip(Me.btnUpdate, "Close form and save all edits to Chat.ini file. ")
        Me.btnUpdate.UseVisualStyleBackColor = False
        '
        'btnAbandon
        '
        Me.btnAbandon.BackColor = System.Drawing.Color.LightGreen
        Me.btnAbandon.Location = New System.Drawing.Point(330, 203)
        Me.btnAbandon.Name = "btnAbandon"
        Me.btnAbandon.Size = New System.Drawing.Size(113, 28)
        Me.btnAbandon.TabIndex = 6
        Me.btnAbandon.Text = "Abandon Edits"
        Me.ToolTip1.SetToolTip(Me.btnAbandon, "Close form and abandon all edits. ")
        Me.btnAbandon.UseVisualStyleBackColor = False
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(38, 199)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(74, 27)
        Me.btnHelp.TabIndex = 10
        Me.btnHelp.Text = "Help"
        Me.ToolTip1.SetToolTip(Me.btnHelp, "Close form and abandon all edits. ")
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'Ipport1
        '
        Me.Ipport1.About = "IP*Works! V9 [Build 5050]"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(107, 77)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(367, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "If you use ""@UTC"" in your text it will be replaced with the current UTC Time."
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(89, 58)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(386, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Preferred Beacon modes are 4FSK @ 200 or 500 Hz bandwidths with FEC Rpt 1"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Blue
        Me.Label6.Location = New System.Drawing.Point(107, 99)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(287, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Example:  N0CALL [AA00aa] ARDOP 4PSK 200Hz at @UTC"
        '
        'BeaconSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(594, 238)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.btnAbandon)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.chkBeacon)
        Me.Controls.Add(Me.nudBeaconInterval)
        Me.Controls.Add(Me.txtFECBeacon)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BeaconSetup"
        Me.Text = "FEC Beacon Setup"
        CType(Me.nudBeaconInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFECBeacon As System.Windows.Forms.TextBox
    Friend WithEvents nudBeaconInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkBeacon As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents btnAbandon As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Ipport1 As nsoftware.IPWorks.Ipport
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
