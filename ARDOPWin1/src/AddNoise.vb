Public Class AddNoise
    ''' <summary>
    ''' Main instance passed in by the caller; the load and closing handlers read and write its
    ''' intStoNdB field.
    ''' </summary>
    Dim objMain As Main
    Private Sub AddNoise_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' On close the value is written back: the spin value when noise is enabled, otherwise 100.
        If chkEnableNoise.Checked Then
            objMain.intStoNdB = CInt(nudStoN.Value)
        Else
            objMain.intStoNdB = 100
        End If
    End Sub

    Private Sub AddNoise_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A stored 100 means noise is off; any other value ticks the box and loads that value into
        ' the spin control.
        If objMain.intStoNdB = 100 Then
            chkEnableNoise.Checked = False
            nudStoN.Enabled = False
        Else
            chkEnableNoise.Checked = True
            nudStoN.Enabled = True
            nudStoN.Value = objMain.intStoNdB
        End If
    End Sub

    Private Sub chkEnableNoise_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnableNoise.CheckStateChanged
        ' The spin control is editable only while the box is ticked.
        If chkEnableNoise.Checked Then
            nudStoN.Enabled = True
        Else
            nudStoN.Enabled = False
        End If

    End Sub

    Public Sub New(ByVal objCaller As Main)
        objMain = objCaller
        InitializeComponent()
    End Sub

End Class
