''' <summary>
''' This chat window loads its settings from Chat.ini in the startup folder, then opens the TNC
''' link: a serial port if one is saved, otherwise TCP/IP. Every line shown to the user goes through
''' queSessionEvents first. An entry is either a ready-made string or a byte array whose first byte
''' is a DataType. Entries come from TNC events, typed text, beacons and the TNC data port.
''' tmrSession drains the queue into rtbSession and fires the beacon when it is due. Menu items send
''' TNC commands only after their dialog returns OK.
''' </summary>
Public Class Main
    Private WithEvents objTNC As TNCInterface

    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        strExecutionDirectory = Application.StartupPath & "\"
        strLogsDirectory = strExecutionDirectory & "Logs\"
        My.Computer.FileSystem.CreateDirectory(strLogsDirectory)
        ' Seeds Rnd, which SendBeacon uses to randomise the beacon interval.
        Randomize()

        ' What the dialogs save, and the TNC link.
        objINIFile = New INIFile(strExecutionDirectory & "Chat.ini")
        intCallRepeats = objINIFile.GetInteger("ARDOP Chat", "Call Repeats", 5)
        ' A saved value that CBool cannot convert throws here, during Load.
        blnEnableBeacon = CBool(objINIFile.GetString("ARDOP Chat", "Enable Beacon", "False"))
        strFECBeaconText = objINIFile.GetString("ARDOP Chat", "FEC Beacon Text", "")
        intBeaconInterval = objINIFile.GetInteger("ARDOP Chat", "Beacon Interval", 10)
        ' The current strTCPIPAddress is the default, so its existing value stays when the key is
        ' missing.
        strTCPIPAddress = objINIFile.GetString("ARDOP Chat", "TCPIP Address", strTCPIPAddress)
        intTCPIPPort = objINIFile.GetInteger("ARDOP Chat", "TCPIP Port", 8515)
        strSerialCOMport = objINIFile.GetString("ARDOP Chat", "Serial Port", "none")
        intSerialBaud = objINIFile.GetInteger("ARDOP Chat", "Serial Baud", 9600)
        strRecentCalls(0) = "CQ"

        SetMainReference(Me)
        objTNC = New TNCInterface(Me)
        ' The interface type is decided by whichever Properties call comes last, so any saved port
        ' other than "none" selects serial.
        If strSerialCOMport <> "none" Then
            objTNC.SerialProperties(strSerialCOMport, intSerialBaud)
        Else
            objTNC.TCPIPProperties(strTCPIPAddress, intTCPIPPort)
        End If
        ' OpenTNCInterfaces can block Load for about 10 s before it returns False.
        If objTNC.OpenTNCInterfaces() Then
            objTNC.SendCommandToTNC("VERSION")
        Else
            queSessionEvents.Enqueue("F  *** Could not reach the TNC" & vbLf)
        End If
    End Sub

    Private Sub Main_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        objTNC.CloseTNCInterface()
    End Sub

    ''' <summary>
    ''' Queues what the TNC's data port delivered, its DataType first, for the session window.
    ''' </summary>
    Public Sub AppendDataToSessionEvents(ByVal bytData() As Byte)
        queSessionEvents.Enqueue(bytData)
    End Sub

    Private Sub objTNC_CommandFromTNC(ByVal strCmd As String) Handles objTNC.CommandFromTNC
        ' The "C  " prefix marks TNC commands and "F  " marks faults. The tick adds "S  " or "R  "
        ' for byte entries.
        queSessionEvents.Enqueue("C  " & strCmd & vbLf)
    End Sub

    Private Sub objTNC_InterfaceFault(ByVal strFault As String) Handles objTNC.InterfaceFault
        queSessionEvents.Enqueue("F  " & strFault & vbLf)
    End Sub

    ''' <summary>
    ''' Sends the beacon when it is due and moves the session events into the session window.
    ''' </summary>
    Private Sub tmrSession_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrSession.Tick
        Dim objEvent As Object, enmType As DataType, strText As String

        If blnEnableBeacon AndAlso Now >= dttNextBeacon Then SendBeacon()
        Do While queSessionEvents.Count > 0
            objEvent = queSessionEvents.Dequeue
            If TypeOf objEvent Is String Then
                rtbSession.AppendText(CStr(objEvent))
            Else
                strText = GetString(StripTypeFromData(CType(objEvent, Byte()), enmType))
                ' Only SentARQ and SentFEC entries are shown as sent. Every other DataType is
                ' shown as received.
                rtbSession.AppendText(If(enmType = DataType.SentARQ Or enmType = DataType.SentFEC, "S  ", "R  ") & strText & vbLf)
            End If
        Loop
    End Sub

    Private Sub SendBeacon()
        Dim strBeacon As String = strFECBeaconText.Replace("@UTC", Timestamp())

        ' Set first: SendDataToTNC lets this timer tick again while it waits.
        dttNextBeacon = Now.AddMinutes(intBeaconInterval * (0.9 + 0.2 * Rnd()))
        ' The DataType byte is added only to the copy that goes to the session window; the TNC
        ' receives just the beacon text.
        queSessionEvents.Enqueue(GetBytes(Chr(DataType.SentFEC) & strBeacon))
        objTNC.SendDataToTNC(GetBytes(strBeacon))
        objTNC.SendCommandToTNC("FECSEND TRUE")
    End Sub

    Private Sub txtSend_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSend.KeyDown
        Dim strText As String = txtSend.Text

        If e.KeyCode <> Keys.Enter Then Exit Sub
        ' Stops the Enter key from also reaching the text box.
        e.SuppressKeyPress = True
        txtSend.Clear()
        queSessionEvents.Enqueue(GetBytes(Chr(DataType.SentARQ) & strText))
        objTNC.SendDataToTNC(GetBytes(strText))
    End Sub

    Private Sub mnuARQCall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuARQCall.Click
        Using dlgARQCall As New ARQCall
            ' A cancelled dialog returns here, so no command is sent.
            If dlgARQCall.ShowDialog() <> DialogResult.OK Then Exit Sub
        End Using
        objTNC.SendCommandToTNC("ARQBW " & strBandwidth)
        objTNC.SendCommandToTNC("ARQCALL " & strTargetARQCallsign & " " & intCallRepeats)

        ' The call goes first in the recent list, once, and the last one drops off a full list.
        Dim lstCalls As New List(Of String)(strRecentCalls)
        lstCalls.Remove(strTargetARQCallsign)
        lstCalls.Insert(0, strTargetARQCallsign)
        ' For {"CQ","A","B"}, calling "C" gives {"C","CQ","A","B"}, and CopyTo keeps the first
        ' three: {"C","CQ","A"}. Calling "A" instead gives {"A","CQ","B"}.
        lstCalls.CopyTo(0, strRecentCalls, 0, strRecentCalls.Length)
    End Sub

    Private Sub mnuPING_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPING.Click
        Using dlgPING As New PING
            If dlgPING.ShowDialog() <> DialogResult.OK Then Exit Sub
        End Using
        objTNC.SendCommandToTNC("PING " & strPingTarget & " " & intPingRepeats)
        strLastCallsignPINGed = strPingTarget
    End Sub

    Private Sub mnuBeaconSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBeaconSetup.Click
        Using dlgBeaconSetup As New BeaconSetup
            ' The dialog result is not checked, and nothing is sent to the TNC from here.
            dlgBeaconSetup.ShowDialog()
        End Using
    End Sub
End Class
