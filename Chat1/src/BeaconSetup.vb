''' <summary>
''' Loads the shared beacon settings into the form's controls and writes them back when Update is
''' pressed. Update validates the text, then copies the values to the shared variables and saves
''' them to the INI file. Update closes the form with Yes and Abandon with No, leaving the settings
''' untouched.
''' </summary>
Public Class BeaconSetup

    Private Sub BeaconSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        chkBeacon.Checked = blnEnableBeacon
        txtFECBeacon.Text = strFECBeaconText
        ' A stored interval above 60 is shown as 60, e.g. 300 becomes 60.
        nudBeaconInterval.Value = Math.Min(intBeaconInterval, 60)

    End Sub


    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        ' A trimmed length under 65 means at most 64 characters. Longer text changes no setting
        ' and keeps the form open.
        If txtFECBeacon.Text.Trim.Length < 65 Then
            strFECBeaconText = txtFECBeacon.Text.Trim
        Else
            MsgBox("FEC beacon text must be 64 characters or less!", MsgBoxStyle.Information)
            Exit Sub
        End If
        blnEnableBeacon = chkBeacon.Checked
        intBeaconInterval = nudBeaconInterval.Value
        objINIFile.WriteString("ARDOP Chat", "Enable Beacon", blnEnableBeacon.ToString)
        objINIFile.WriteString("ARDOP Chat", "FEC Beacon Text", strFECBeaconText)
        objINIFile.WriteInteger("ARDOP Chat", "Beacon Interval", intBeaconInterval)
        objINIFile.Flush()
        If blnEnableBeacon = True Then
            ' When the beacon is enabled, the next beacon is scheduled five seconds from now.
            dttNextBeacon = Now.AddSeconds(5)
        End If
        Me.DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub btnAbandon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbandon.Click
        Me.DialogResult = Windows.Forms.DialogResult.No
        Me.Close()

    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click

        Try
            Help.ShowHelp(Me, strExecutionDirectory & "ARDOP_Chat Help.chm", HelpNavigator.TopicId, "70")
        Catch
            ' Help failures are passed to Exception with this handler's name as a prefix and are
            ' not rethrown.
            Exception("[BeaconSetup Help_Click] " & Err.Description)
        End Try
    End Sub
End Class
