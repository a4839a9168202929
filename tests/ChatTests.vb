Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Chat1

Public Class ChatTests

    <Fact>
    Public Sub TypedTextGoesToTheTNCAndComesBackAsReceived()
        Dim objMain As Main = OpenChat()
        Try
            Assert.True(PumpUntil(Function() objMain.rtbSession.Text.Contains("VERSION")))
            Assert.StartsWith("P  *** ARDOP_Win TNC VERSION STAND-IN TNC 1.0" & vbLf, objMain.rtbSession.Text)

            objMain.txtSend.Text = "Hello far station"
            ' The Enter handler is private, so it is called by reflection with the text box as the
            ' sender.
            PressEnter(objMain)
            Assert.True(PumpUntil(Function() objMain.rtbSession.Text.Contains("R  Hello")))
            Assert.EndsWith(vbLf & "S  Hello far station" & vbLf & "R  Hello far station" & vbLf, objMain.rtbSession.Text)
            Assert.Equal("", objMain.txtSend.Text)
        Finally
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WithoutATNCOrItsSerialPortTheWindowSaysSoAndTheLogHasWhy()
        For Each strLog As String In {"Chat", "Chat1"}
            ' Today's logs, named by the UTC date, are deleted first so that the Contains checks
            ' below can only match entries written by this run.
            File.Delete(ChatFile("Logs/" & strLog & " Exceptions " & Format(Date.UtcNow, "yyyyMMdd") & ".log"))
        Next
        ' Neither link can be reached: nothing listens on TCP port 48535, and the serial port is
        ' given a device name that the test expects to fail to open.
        For Each strLink As String In {"TCPIP Port=48535", "Serial Port=/dev/ttyNONE"}
            Dim objMain As Main = OpenChat(strLink)
            Try
                Assert.True(PumpUntil(Function() objMain.rtbSession.Text <> ""))
                ' A TCP link and a serial link that both fail show the same single line, so the
                ' cause can only be read from the logs.
                Assert.Equal("F  *** Could not reach the TNC" & vbLf, objMain.rtbSession.Text)
            Finally
                objMain.Close()
            End Try
        Next
        ' The TCP failure waits 10 seconds, is logged in the Chat log and names the command port
        ' and the data port one above it, while the serial failure goes to the Chat1 log.
        Assert.Contains("10 sec Timeout. Could not connect to TNC TCPIP Ports 48535 and 48536",
                        File.ReadAllText(ChatFile("Logs/Chat Exceptions " & Format(Date.UtcNow, "yyyyMMdd") & ".log")))
        Assert.Contains("Serial link startup, Err: ",
                        File.ReadAllText(ChatFile("Logs/Chat1 Exceptions " & Format(Date.UtcNow, "yyyyMMdd") & ".log")))
    End Sub

    <Fact>
    Public Sub RepliesAndFramesSplitOrJoinedAcrossReadsComeOutWholeAndInOrder()
        ' Raw listeners take the place of the TNC so the test decides exactly how bytes are split
        ' across writes; only 48525 is given below, and the data connection goes to the port one
        ' above it.
        Dim objControlPort As New TcpListener(IPAddress.Loopback, 48525), objDataPort As New TcpListener(IPAddress.Loopback, 48526)
        Dim objMain As New Main, lstCommands As New List(Of String)
        Dim objTNC As New TNCInterface(objMain)

        objControlPort.Start()
        objDataPort.Start()
        AddHandler objTNC.CommandFromTNC, Sub(strCmd) lstCommands.Add(strCmd)
        objTNC.TCPIPProperties("127.0.0.1", 48525)
        Try
            Assert.True(objTNC.OpenTNCInterfaces())
            Dim objControl As NetworkStream = objControlPort.AcceptTcpClient.GetStream
            Dim objData As NetworkStream = objDataPort.AcceptTcpClient.GetStream
            ' This test does not go through OpenChat, so it clears the shared queue itself to
            ' count only its own frames.
            queSessionEvents.Clear()

            ' Two replies and the start of a third in one read, then the rest of it.
            objControl.Write(GetBytes("PING W1AW 1" & vbCr & "ARQBW 500MAX" & vbCr & "ARQ"), 0, 28)
            ' A frame cut after its first payload byte, then its end and a whole second frame.
            objData.Write({0, 4, DataType.RcvdARQ, 65}, 0, 4)
            ' The pause lets the first writes arrive as reads of their own, so the rest of each
            ' reply and frame arrives in a later read.
            Thread.Sleep(300)
            ' The first write was 28 bytes: 12 for "PING W1AW 1" with its CR, 13 for "ARQBW
            ' 500MAX" with its CR, and 3 for the unfinished "ARQ". These 12 bytes complete it as
            ' "ARQCALL W1AW 5", so the partial reply must be held until its CR arrives.
            objControl.Write(GetBytes("CALL W1AW 5" & vbCr), 0, 12)
            ' The first frame's length of 4 counts its type byte and 65, plus 66 and 67 sent here,
            ' giving {RcvdARQ, 65, 66, 67}. The next frame, of length 2, follows in the same read
            ' and carries only RcvdFEC and 68.
            objData.Write({66, 67, 0, 2, DataType.RcvdFEC, 68}, 0, 6)

            Assert.True(SpinWait.SpinUntil(Function() lstCommands.Count = 3 And queSessionEvents.Count = 2, 5000))
            ' The replies come out whole and in the order sent, with the split reply joined into
            ' one.
            Assert.Equal({"PING W1AW 1", "ARQBW 500MAX", "ARQCALL W1AW 5"}, lstCommands)
            Assert.Equal(New Byte() {DataType.RcvdARQ, 65, 66, 67}, CType(queSessionEvents.Dequeue, Byte()))
            Assert.Equal(New Byte() {DataType.RcvdFEC, 68}, CType(queSessionEvents.Dequeue, Byte()))

            ' A CRC fault reply to a command sent does not hold up the replies after it.
            objTNC.SendCommandToTNC("ARQCALL W1AW 5")
            ' These are 9 bytes for "CRCFAULT" and 13 for "DISCONNECTED", each with its CR. After
            ' the ARQCALL command, the CRCFAULT reply does not reach CommandFromTNC, so the count
            ' goes from 3 to 4 and DISCONNECTED is the fourth.
            objControl.Write(GetBytes("CRCFAULT" & vbCr & "DISCONNECTED" & vbCr), 0, 22)
            Assert.True(SpinWait.SpinUntil(Function() lstCommands.Count = 4, 5000))
            Assert.Equal("DISCONNECTED", lstCommands(3))

            ' A reply and a frame cut off by the link going down are dropped when the link is opened again.
            objControl.Write(GetBytes("BUS"), 0, 3)
            objData.Write({0, 4, DataType.RcvdARQ, 65}, 0, 4)
            Thread.Sleep(300)
            ' Opening the interfaces again leaves "BUS" and the 2 of 4 frame bytes unused, so the
            ' new reply reads "BUSY FALSE" and not "BUSBUSY FALSE", and only the FEC frame is
            ' queued.
            Assert.True(objTNC.OpenTNCInterfaces())
            objControlPort.AcceptTcpClient.GetStream.Write(GetBytes("BUSY FALSE" & vbCr), 0, 11)
            objDataPort.AcceptTcpClient.GetStream.Write({0, 2, DataType.RcvdFEC, 68}, 0, 4)
            Assert.True(SpinWait.SpinUntil(Function() lstCommands.Count = 5 And queSessionEvents.Count = 1, 5000))
            Assert.Equal("BUSY FALSE", lstCommands(4))
            Assert.Equal(New Byte() {DataType.RcvdFEC, 68}, CType(queSessionEvents.Dequeue, Byte()))
        Finally
            objTNC.CloseTNCInterface()
            objMain.Dispose()
            objControlPort.Stop()
            objDataPort.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ARQCallSendsBandwidthAndCallAndKeepsTheRecentCalls()
        Dim objMain As Main = OpenChat()
        Try
            ' The 11 recent-call slots, 0 to 10, are filled with K1AA to K1AK.
            For intCall As Integer = 0 To 10
                strRecentCalls(intCall) = "K1A" & Chr(65 + intCall)
            Next
            WhenShown(Of ARQCall)(Sub(dlgCall)
                                      ' The callsign is typed in lower case, and it is stored
                                      ' below as W1AW.
                                      dlgCall.txtCallsign.Text = "w1aw"
                                      dlgCall.btnCallCallsign.PerformClick()
                                  End Sub)
            objMain.mnuARQCall.PerformClick()

            Assert.Equal("W1AW", strTargetARQCallsign)
            Assert.Equal("5", New INIFile(ChatFile("Chat.ini")).GetString("ARDOP Chat", "Call Repeats", ""))
            Assert.True(PumpUntil(Function() objMain.rtbSession.Text.Contains("ARQCALL")))
            ' Both commands go out in this order, the bandwidth first and then the call with 5
            ' repeats, which matches the Call Repeats value saved to Chat.ini.
            Assert.EndsWith(vbLf & "C  ARQBW 500MAX" & vbLf & "C  ARQCALL W1AW 5" & vbLf, objMain.rtbSession.Text)
            ' The new call goes in at the front and everything else moves down one: K1AA moves to
            ' slot 1, K1AJ moves to slot 10, and K1AK drops off the list.
            Assert.Equal({"W1AW", "K1AA", "K1AJ"}, {strRecentCalls(0), strRecentCalls(1), strRecentCalls(10)})

            ' Calling the first recent call again keeps it first, and only once.
            WhenShown(Of ARQCall)(Sub(dlgCall) dlgCall.btnCallRecentCallsigns.PerformClick())
            objMain.mnuARQCall.PerformClick()
            ' A call that is already first is not added a second time, so the list stays as it
            ' was.
            Assert.Equal({"W1AW", "K1AA", "K1AJ"}, {strRecentCalls(0), strRecentCalls(1), strRecentCalls(10)})
        Finally
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PINGSendsItsCommand()
        Dim objMain As Main = OpenChat()
        Try
            WhenShown(Of PING)(Sub(dlgPING)
                                   dlgPING.txtCallsign.Text = "k1abc"
                                   dlgPING.nudRepeat.Value = 3
                                   dlgPING.btnPINGCallsign.PerformClick()
                               End Sub)
            objMain.mnuPING.PerformClick()

            ' The callsign is stored in upper case, and the repeat count of 3 set in the dialog
            ' appears as the last field of the PING command.
            Assert.Equal("K1ABC", strLastCallsignPINGed)
            Assert.True(PumpUntil(Function() objMain.rtbSession.Text.Contains("C  PING")))
            Assert.EndsWith(vbLf & "C  PING K1ABC 3" & vbLf, objMain.rtbSession.Text)
        Finally
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub BeaconSetupRefusesALongTextAndSavesTheBeaconWhichGoesOutWithItsTime()
        Dim intInterval As Integer, blnSentRefused, blnEnabledRefused As Boolean
        ' Clearing this first means the time checked below can only have been set by this test.
        dttNextBeacon = Nothing
        Dim objMain As Main = OpenChat("Beacon Interval=90")
        Try
            WhenShown(Of BeaconSetup)(Sub(dlgBeacon)
                                          intInterval = CInt(dlgBeacon.nudBeaconInterval.Value)
                                          dlgBeacon.chkBeacon.Checked = True
                                          ' A text over 64 characters is refused with a message and changes nothing.
                                          dlgBeacon.txtFECBeacon.Text = New String("X"c, 65)
                                          ' The refusal opens a message box, so a second timer is
                                          ' set up to close it before the click that would
                                          ' otherwise block.
                                          WhenShown(Of Form)(Sub(dlgMessage) dlgMessage.Close())
                                          dlgBeacon.btnUpdate.PerformClick()
                                          ' A one-second wait finding no FECSEND confirms that the
                                          ' refused text sent nothing.
                                          blnSentRefused = PumpUntil(Function() objMain.rtbSession.Text.Contains("FECSEND"), 1)
                                          blnEnabledRefused = blnEnableBeacon
                                          dlgBeacon.txtFECBeacon.Text = "N0CALL at @UTC"
                                          dlgBeacon.btnUpdate.PerformClick()
                                      End Sub)
            objMain.mnuBeaconSetup.PerformClick()

            ' Chat.ini held an interval of 90, but the dialog shows 60, and 60 is also what gets
            ' saved.
            Assert.Equal(60, intInterval)
            Assert.False(blnSentRefused)
            Assert.False(blnEnabledRefused)
            ' After the update, the next beacon is due 3 to 5 seconds later.
            Assert.InRange((dttNextBeacon - Now).TotalSeconds, 3, 5)
            Dim objSaved As New INIFile(ChatFile("Chat.ini"))
            Assert.Equal({"True", "N0CALL at @UTC", "60"}, {objSaved.GetString("ARDOP Chat", "Enable Beacon", ""),
                          objSaved.GetString("ARDOP Chat", "FEC Beacon Text", ""), objSaved.GetString("ARDOP Chat", "Beacon Interval", "")})

            Assert.True(PumpUntil(Function() objMain.rtbSession.Text.Contains("FECSEND TRUE") And objMain.rtbSession.Text.Contains("R  N0CALL")))
            ' The beacon is turned off here, as well as in Finally, so that no second beacon
            ' changes the text checked below.
            blnEnableBeacon = False
            ' "@UTC" is replaced by a time written as yyyy/MM/dd HH:mm, and the sent line comes
            ' before the FECSEND TRUE command.
            Assert.Matches("S  N0CALL at \d{4}/\d\d/\d\d \d\d:\d\d\n(.*\n)*C  FECSEND TRUE\n", objMain.rtbSession.Text)
            ' After a beacon goes out, the next one is set about 60 minutes later, matching the
            ' saved interval.
            Assert.InRange((dttNextBeacon - Now).TotalMinutes, 53.9, 66)
        Finally
            blnEnableBeacon = False
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub INIFileReadsBackWhatWasFlushed()
        Dim strPath As String = Path.GetTempFileName
        Try
            Dim objWritten As New INIFile(strPath)
            ' The value contains "=", and it reads back in full, so only the first "=" on a line
            ' separates the key from its value.
            objWritten.WriteString("ARDOP Chat", "FEC Beacon Text", "CQ de N0CALL=test")
            ' The same key name in another section is kept apart, and the lookup below for Call
            ' Repeats under ARDOP Chat still gets its default of 5.
            objWritten.WriteInteger("Other", "Call Repeats", 7)
            objWritten.Flush()

            Dim objRead As New INIFile(strPath)
            Assert.Equal("CQ de N0CALL=test", objRead.GetString("ARDOP Chat", "FEC Beacon Text", ""))
            Assert.Equal(7, objRead.GetInteger("Other", "Call Repeats", 0))
            Assert.Equal(5, objRead.GetInteger("ARDOP Chat", "Call Repeats", 5))
            ' A value that is not a number makes GetInteger return the default it was given.
            Assert.Equal(9, objRead.GetInteger("ARDOP Chat", "FEC Beacon Text", 9))
        Finally
            File.Delete(strPath)
        End Try
    End Sub
End Class
