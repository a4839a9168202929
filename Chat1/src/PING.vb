''' <summary>
''' Dialog for choosing a callsign to ping, typed in or picked from recent calls, along with a
''' repeat count. Loading seeds the controls from shared state, and either accept button checks the
''' callsign's syntax, writes the target and repeat count back to that shared state, and closes with
''' OK for the caller to read. Cancel closes without changing them.
''' </summary>
Public Class PING
    Private Sub PING_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        blnARQCalling = False
        txtCallsign.Text = strLastCallsignPINGed
        ' Clamps the stored count to at least 1, so a stored 0 shows as 1.
        nudRepeat.Value = Math.Max(1, intPingRepeats)
        cmbRecent.Items.Clear()
        For Each strCall In strRecentCalls
            ' The list stops at the first empty slot, so later entries are never shown.
            If IsNothing(strCall) Then Exit For
            ' CQ is left out because it isn't a callsign to ping.
            If strCall <> "CQ" Then cmbRecent.Items.Add(strCall)
        Next
        If cmbRecent.Items.Count > 0 Then
            cmbRecent.Text = cmbRecent.Items.Item(0)
        Else
            cmbRecent.Text = ""
        End If
    End Sub

    Private Sub btnPINGCallsign_Click(sender As System.Object, e As System.EventArgs) Handles btnPINGCallsign.Click
        If Not CheckValidCallsignSyntax(txtCallsign.Text.Trim.ToUpper()) Then
            MsgBox("Invalid Call sign syntax!", MsgBoxStyle.Exclamation, "Invalid Call sign")
        Else
            ' The value saved is the same trimmed, upper-cased text that passed validation.
            strPingTarget = txtCallsign.Text.ToUpper().Trim()
            intPingRepeats = nudRepeat.Value
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnPINGRecentCallsigns_Click(sender As System.Object, e As System.EventArgs) Handles btnPINGRecentCallsigns.Click
        If Not CheckValidCallsignSyntax(cmbRecent.Text.Trim.ToUpper()) Then
            MsgBox("Invalid Call sign syntax!", MsgBoxStyle.Exclamation, "Invalid Call sign")
        Else
            strPingTarget = cmbRecent.Text.Trim().ToUpper()
            intPingRepeats = nudRepeat.Value
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
