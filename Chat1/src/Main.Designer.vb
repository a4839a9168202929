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
        Me.components = New System.ComponentModel.Container
        Me.mnuMain = New System.Windows.Forms.MenuStrip
        Me.mnuARQCall = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPING = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuBeaconSetup = New System.Windows.Forms.ToolStripMenuItem
        Me.rtbSession = New System.Windows.Forms.RichTextBox
        Me.txtSend = New System.Windows.Forms.TextBox
        Me.tmrSession = New System.Windows.Forms.Timer(Me.components)
        Me.mnuMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuARQCall, Me.mnuPING, Me.mnuBeaconSetup})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Size = New System.Drawing.Size(584, 24)
        Me.mnuMain.TabIndex = 0
        '
        'mnuARQCall
        '
        Me.mnuARQCall.Name = "mnuARQCall"
        Me.mnuARQCall.Size = New System.Drawing.Size(66, 20)
        Me.mnuARQCall.Text = "ARQ Call"
        '
        'mnuPING
        '
        Me.mnuPING.Name = "mnuPING"
        Me.mnuPING.Size = New System.Drawing.Size(43, 20)
        Me.mnuPING.Text = "PING"
        '
        'mnuBeaconSetup
        '
        Me.mnuBeaconSetup.Name = "mnuBeaconSetup"
        Me.mnuBeaconSetup.Size = New System.Drawing.Size(89, 20)
        Me.mnuBeaconSetup.Text = "Beacon Setup"
        '
        'rtbSession
        '
        Me.rtbSession.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbSession.Location = New System.Drawing.Point(0, 24)
        Me.rtbSession.Name = "rtbSession"
        Me.rtbSession.ReadOnly = True
        Me.rtbSession.Size = New System.Drawing.Size(584, 317)
        Me.rtbSession.TabIndex = 2
        Me.rtbSession.Text = ""
        '
        'txtSend
        '
        Me.txtSend.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.txtSend.Location = New System.Drawing.Point(0, 341)
        Me.txtSend.Name = "txtSend"
        Me.txtSend.Size = New System.Drawing.Size(584, 20)
        Me.txtSend.TabIndex = 1
        '
        'tmrSession
        '
        Me.tmrSession.Enabled = True
        Me.tmrSession.Interval = 200
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 361)
        Me.Controls.Add(Me.rtbSession)
        Me.Controls.Add(Me.txtSend)
        Me.Controls.Add(Me.mnuMain)
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "Main"
        Me.Text = "ARDOP Chat"
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuARQCall As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPING As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBeaconSetup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rtbSession As System.Windows.Forms.RichTextBox
    Friend WithEvents txtSend As System.Windows.Forms.TextBox
    Friend WithEvents tmrSession As System.Windows.Forms.Timer
End Class
