''' <summary>
''' A dialog that picks an ARQ call target, either a typed call sign or one from the recent list. It
''' checks the call sign's syntax and, on success, stores the target, repeat count and bandwidth in
''' shared variables, saves the repeat count to the INI file and closes with OK. Load fills the
''' controls from those same shared values, so the last call sign, bandwidth and repeat count carry
''' over to the next opening.
''' </summary>
Public Class ARQCall

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnCallCallsign_Click(sender As System.Object, e As System.EventArgs) Handles btnCallCallsign.Click

        If CheckValidCallsignSyntax(txtCallsign.Text.Trim.ToUpper) = False Then
            ' No good..
            MsgBox("Invalid Call sign syntax!", MsgBoxStyle.Exclamation, "Invalid Call sign")
        Else
            strTargetARQCallsign = txtCallsign.Text.ToUpper.Trim
            ' Only this typed-call path updates the last called sign, which Load puts back in the
            ' text box next time.
            strLastCallsignCalled = strTargetARQCallsign
            intCallRepeats = nudRepeat.Value

            strBandwidth = cmbBandwidth.Text.ToUpper.Trim

            ' Save Call repeats
            objINIFile.WriteInteger("ARDOP Chat", "Call Repeats", intCallRepeats)
            ' Flush writes the saved repeat count to disk now, not later.
            objINIFile.Flush()
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ARQCall_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub ARQCall_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ' The calling flag is reset each time the dialog opens.
        blnARQCalling = False

        txtCallsign.Text = strLastCallsignCalled

        cmbBandwidth.Text = strBandwidth
        nudRepeat.Value = intCallRepeats

        ' Load recent call signs
        cmbRecent.Items.Clear()
        For Each strCall As String In strRecentCalls
            ' The recent list ends at its first Nothing entry, so any entries after a gap are not
            ' shown.
            If IsNothing(strCall) = True Then Exit For
            cmbRecent.Items.Add(strCall)
        Next
        ' The first recent call sign is shown as the default choice.
        cmbRecent.Text = cmbRecent.Items.Item(0)
    End Sub

    Private Sub btnCallRecentCallsigns_Click(sender As System.Object, e As System.EventArgs) Handles btnCallRecentCallsigns.Click
        ' CQ needs no call sign check
        If cmbRecent.Text <> "CQ" Then
            ' Only the exact text "CQ" skips this check, so "cq" or " CQ" still goes through
            ' validation.
            If CheckValidCallsignSyntax(cmbRecent.Text.Trim.ToUpper) = False Then
                ' No good..
                MsgBox("Invalid Call sign syntax!", MsgBoxStyle.Exclamation, "Invalid Call sign")
                Exit Sub
            End If
        End If

        strTargetARQCallsign = cmbRecent.Text.ToUpper.Trim
        intCallRepeats = nudRepeat.Value
        strBandwidth = cmbBandwidth.Text.Trim.ToUpper
        ' Save Call repeats
        objINIFile.WriteInteger("ARDOP Chat", "Call Repeats", intCallRepeats)
        objINIFile.Flush()

        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub
End Class
