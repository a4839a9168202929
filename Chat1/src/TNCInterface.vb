' Connects the host program to a TNC and moves commands and data between them. Callers choose the
' link with TCPIPProperties, SerialProperties or BluetoothProperties, then call OpenTNCInterfaces,
' then send with SendCommandToTNC or SendDataToTNC, and finally call CloseTNCInterface. Over
' TCP/IP two sockets are used: text commands ending in CR go out on the control port, and
' length-prefixed data frames go out on the next port number. On links other than TCP/IP, a
' two-byte CRC16 is added to each frame. Incoming control bytes are split at CR into commands that
' are logged or raised as CommandFromTNC, and incoming data frames are passed to
' objMain.AppendDataToSessionEvents. Both sends record the frame and reset intRetryCnt, and
' CRCFAULT replies use both when they are logged.
Imports System.IO.Ports
Imports System.Threading

Public Class TNCInterface
    ''' <summary>
    ''' Control socket. Because it is WithEvents, giving this field a new Ipport, as
    ''' OpenTNCInterfaces does, moves the Handles bindings below to the new instance.
    ''' </summary>
    Private WithEvents objTCPIPControl As New nsoftware.IPWorks.Ipport
    ''' <summary>
    ''' Data socket, opened on intTCPIPPort + 1 and carrying frames that start with a two-byte
    ''' length.
    ''' </summary>
    Private WithEvents objTCPIPData As New nsoftware.IPWorks.Ipport
    Private WithEvents objSerial As New SerialPort
    Private objMain As Main 'Only used for AppendDataToSessionEvents method call
    Private objTCPIPCmdLock As New Object
    ''' <summary>
    ''' Both OnDataIn handlers take this same lock, so parsing of control bytes and parsing of data
    ''' bytes never run at the same time.
    ''' </summary>
    Private objTCPIPDataLock As New Object


    ''' <summary>
    ''' Set by whichever Properties method ran last. Every Select in the class branches on this
    ''' value.
    ''' </summary>
    Private strInterfaceType As String = ""  'either 'TCPIP', 'SERIAL', or 'BLUETOOTH'
    Private strTCPIPAddress As String
    Private intTCPIPPort As Integer
    Private strSerialPort As String
    Private intSerialBaud As Integer
    Private strBlueToothPairing As String

    Private intTNCIBDataPtr As Integer = 0
    Private intTNCIBCmdPtr As Integer = 0
    ''' <summary>
    ''' Number of CRCFAULT replies since the last frame was sent. Each call to SendCommandToTNC or
    ''' SendDataToTNC resets it to 0.
    ''' </summary>
    Private intRetryCnt As Integer

    Private blnTCPIPInterface As Boolean = False
    Private blnSerialInterface As Boolean = False
    Private blnBlueToothInterface As Boolean = False

    ''' <summary>
    ''' Set by OnReadyToSend and cleared by error code 10035. SendDataToTNC waits up to 2000 ms for
    ''' it to be True.
    ''' </summary>
    Private blnTCPIPDataRdyToSend As Boolean = False
    Private blnTCPIPControlRdyToSend As Boolean = False
    ''' <summary>
    ''' True while control bytes without a CR are waiting. Together with the timestamp in
    ''' objTCPIPControl_OnDataIn, it lets an incomplete command time out after 1000 ms.
    ''' </summary>
    Private blnProcessingTNCIBCmd As Boolean = False

    ''' <summary>
    ''' These buffers are Nothing until OpenTNCInterfaces makes them zero-length arrays.
    ''' AppendDataToBuffer reads .Length, so the interface must be opened before any bytes arrive.
    ''' </summary>
    Private bytTNCIBCmdBuffer() As Byte = Nothing
    Private bytTNCIBDataBuffer() As Byte = Nothing
    ''' <summary>
    ''' The last command or data frame sent, with its CRC when present. It is kept so a CRCFAULT log
    ''' can describe what was sent.
    ''' </summary>
    Private bytLastCmdDataToTNC() As Byte = Nothing


    '*************************************************************************************************
    '**                                  Public Routines                                            **
    '*************************************************************************************************
    Public ReadOnly Property InterfaceType As String
        Get
            Return strInterfaceType
        End Get
    End Property
    ''' <summary>
    ''' Always returns True, whatever the link type or state.
    ''' </summary>
    Public ReadOnly Property TNCRDY() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' For TCPIP, this is True only while both the control socket and the data socket are
    ''' connected.
    ''' </summary>
    Public ReadOnly Property Connected As Boolean
        Get
            Select Case strInterfaceType
                Case "TCPIP"
                    If IsNothing(objTCPIPControl) Then Return False
                    If IsNothing(objTCPIPData) Then Return False
                    Return (objTCPIPControl.Connected And objTCPIPData.Connected)
                Case "SERIAL"
                Case "BLUETOOTH"
                Case Else
                    Return False
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Only the control port is stored. The data port is always derived as intPort + 1 when
    ''' connecting.
    ''' </summary>
    Sub TCPIPProperties(strAddress As String, intPort As Integer)
        strTCPIPAddress = strAddress
        intTCPIPPort = intPort
        strInterfaceType = "TCPIP"
    End Sub
    Sub SerialProperties(strComPort As String, intBaud As Integer)
        strSerialPort = strComPort
        intSerialBaud = intBaud
        strInterfaceType = "SERIAL"

    End Sub
    Sub BluetoothProperties(strPairing As String)
        strBlueToothPairing = strPairing
        strInterfaceType = "BLUETOOTH"

    End Sub
    Public Function OpenTNCInterfaces() As Boolean

        ' Called to start or restart the physical TNC Interfaces
        ' Will return True if successful, False, if not
        ReDim bytTNCIBCmdBuffer(-1)
        ' ReDim to -1 gives zero-length arrays. Clearing the flag throws away any half-received
        ' command left from an earlier session.
        blnProcessingTNCIBCmd = False
        ReDim bytTNCIBDataBuffer(-1)

        Select Case strInterfaceType
            Case "TCPIP"

                ' Any earlier control socket is disconnected and disposed, so each open or reopen
                ' starts from a new Ipport.
                If IsNothing(objTCPIPControl) = False Then
                    objTCPIPControl.Linger = False
                    objTCPIPControl.Connected = False
                    objTCPIPControl.Dispose()
                    objTCPIPControl = Nothing
                End If
                objTCPIPControl = New nsoftware.IPWorks.Ipport

                ' One 10-second budget covers both connect loops. tmStarted is not reset for the
                ' data loop, so time spent on the control port reduces the time left for the data
                ' port.
                Dim tmStarted As Date = Now()
                Do While Now.Subtract(tmStarted).TotalSeconds < 10
                    Try
                        ' Each attempt forces a disconnect, waits 100 ms and reapplies the
                        ' settings. If setting Connected = True throws, the Catch swallows it and
                        ' the loop tries again after the 100 ms sleep at the bottom.
                        objTCPIPControl.Connected = False
                        Thread.Sleep(100)
                        objTCPIPControl.Linger = True
                        objTCPIPControl.KeepAlive = True
                        objTCPIPControl.AcceptData = True

                        objTCPIPControl.RemoteHost = strTCPIPAddress
                        objTCPIPControl.RemotePort = intTCPIPPort

                        objTCPIPControl.Connected = True

                    Catch
                    End Try
                    ' The data socket is opened only after the control socket connects.
                    If objTCPIPControl.Connected = True Then
                        ' continue only if TCPIPControl connection is successful
                        If IsNothing(objTCPIPData) = False Then
                            objTCPIPData.Linger = False
                            objTCPIPData.Connected = False
                            objTCPIPData.Dispose()
                            objTCPIPData = Nothing
                        End If
                        objTCPIPData = New nsoftware.IPWorks.Ipport

                        Do While Now.Subtract(tmStarted).TotalSeconds < 10
                            Try
                                objTCPIPData.Connected = False
                                Thread.Sleep(100)
                                objTCPIPData.Linger = True
                                objTCPIPData.KeepAlive = True
                                objTCPIPData.AcceptData = True
                                objTCPIPData.RemoteHost = strTCPIPAddress
                                ' For example, control port 8515 gives data port 8516.
                                objTCPIPData.RemotePort = intTCPIPPort + 1
                                objTCPIPData.Connected = True
                                ' Waits a second after each data connect attempt before checking
                                ' Connected.
                                Thread.Sleep(1000)
                            Catch
                            End Try
                            If objTCPIPData.Connected = True Then Exit Do
                        Loop
                        ' Returns from inside the outer loop even if the data loop ran out of
                        ' time, so that case returns False without the timeout message below.
                        Return (objTCPIPControl.Connected And objTCPIPData.Connected)
                    End If
                    Thread.Sleep(100)
                Loop
                ' Reached only when the control socket never connected within the 10 seconds.
                If objTCPIPControl.Connected = False Then
                    objTCPIPControl.Linger = False
                    Thread.Sleep(100)
                End If
                If objTCPIPData.Connected = False Then
                    objTCPIPData.Linger = False
                    Thread.Sleep(100)
                End If

                Exceptions("[TNCInterface.OpenTNCInterface] 10 sec Timeout. Could not connect to TNC TCPIP Ports " & intTCPIPPort.ToString & " and " & (intTCPIPPort + 1).ToString)
                Return False
            Case "SERIAL"

                ' Sets no parity and one stop bit. Other settings keep their SerialPort defaults.
                If IsNothing(objSerial) Then objSerial = New SerialPort
                objSerial.PortName = strSerialPort
                objSerial.BaudRate = intSerialBaud
                objSerial.Parity = IO.Ports.Parity.None
                objSerial.StopBits = IO.Ports.StopBits.One
                Try
                    objSerial.Open()
                Catch ex As Exception
                    Exception("[OpenTNCInterface.EnableHostLink]  Serial link startup, Err: " & ex.ToString)
                    Return False
                End Try
                ' Text read from the port is added up until "RDY" appears anywhere in it, polling
                ' every 100 ms for up to 10 s. Read errors during polling are ignored.
                Dim strRDY As String = objSerial.ReadExisting
                Dim tmRDYStarted As Date = Now  ' RDY should be returned much more quickly but some old SCS TNCs take a while with lots of LEDs to flash
                Do While Now.Subtract(tmRDYStarted).TotalSeconds < 10
                    Try
                        strRDY = strRDY & objSerial.ReadExisting
                    Catch
                    End Try
                    If strRDY.IndexOf("RDY") <> -1 Then Return True 'Immediately Exit
                    System.Threading.Thread.Sleep(100)
                Loop
                Exceptions("[TNCInterface.OpenTNCInterface (serial)] RDY Response 10 sec Timeout")
                Return False
            Case "BLUETOOTH"

        End Select

    End Function
    Public Function SendCommandToTNC(strCommand As String) As Boolean


        ' The command is trimmed, upper-cased and ended with CR. For example, " abc " becomes
        ' "ABC" + CR, which is 4 bytes.
        Dim bytData() As Byte = GetBytes(strCommand.Trim.ToUpper & vbCr)
        If strInterfaceType <> "TCPIP" Then
            ' On links other than TCP/IP, two bytes are added and the CRC is computed over
            ' everything up to and including the CR. In the 4-byte example the array grows to 6,
            ' GenCRC16 covers indices 0 to 3, and it writes the CRC into indices 4 and 5.
            ReDim Preserve bytData((bytData.Length - 1) + 2)
            GenCRC16(bytData, 0, bytData.Length - 3)
        End If
        bytLastCmdDataToTNC = bytData
        intRetryCnt = 0

        Select Case strInterfaceType
            Case "TCPIP"
                Try
                    If IsNothing(objTCPIPControl) Then
                        Exception("[TNCInterface.SendCommandToTNC] TCPIPControl was nothing")
                        Return False
                    End If
                    If objTCPIPControl.Connected = False Then
                        Exception("[TNCInterface.SendCommandToTNC] TCPIPControl was not Connected")
                        Return False
                    End If
                    ' Unlike SendDataToTNC, this send does not wait for a ready-to-send flag.
                    objTCPIPControl.Send(bytData)
                    Return True
                Catch ex As Exception
                    Exception("[TNCInterface.SendCommandToTNC] Err: " & ex.ToString)
                    Return False
                End Try
            Case "SERIAL"
            Case "BLUETOOTH"
        End Select

    End Function
    Public Function SendDataToTNC(bytData() As Byte) As Boolean

        ' The frame is sized for 2 length bytes, the data and 2 CRC bytes, so n data bytes give n
        ' + 4 bytes.
        Dim bytLeaderData(0 To 1 + bytData.Length + 2) As Byte

        Array.Copy(bytData, 0, bytLeaderData, 2, bytData.Length)
        ' The length is written big-endian from its low 16 bits. For example, 300 bytes gives
        ' 0x01, 0x2C.
        bytLeaderData(0) = (bytData.Length And 65280) >> 8
        bytLeaderData(1) = bytData.Length And 255
        If strInterfaceType <> "TCPIP" Then
            ' The CRC covers the length bytes and the data (indices 0 to n+1) and is written into
            ' the last two slots.
            GenCRC16(bytLeaderData, 0, bytData.Length + 1)
        Else
            ' Over TCP/IP the two CRC slots are dropped, which leaves n + 2 bytes.
            ReDim Preserve bytLeaderData(bytLeaderData.Length - 3)
        End If
        bytLastCmdDataToTNC = bytLeaderData
        intRetryCnt = 0

        Select Case strInterfaceType
            Case "TCPIP"
                Try
                    If IsNothing(objTCPIPData) Then
                        Exception("[TNCInterface.SendDataToTNC] TCPIPData was nothing")
                        Return False
                    End If
                    If objTCPIPData.Connected = False Then
                        Exception("[TNCInterface.SendDataToTNC] TCPIPData was not Connected")
                        Return False
                    End If

                    '... wait for Rdy to send
                    If blnTCPIPDataRdyToSend = False Then
                        Dim tmWaitingForRTS As Date = Now
                        Do While (Now - tmWaitingForRTS).TotalMilliseconds < 2000 And blnTCPIPDataRdyToSend = False
                            Thread.Sleep(50)
                        Loop
                        If blnTCPIPDataRdyToSend = False Then
                            Exception("[TNCInterface.SendDataToTNC] TCPIPDataRdyToSend not ready after 2000 ms")
                            Return False
                        End If
                    End If
                    objTCPIPData.Send(bytLeaderData)

                    ' give just a little time for the TCPIP data to be processed/looped back from  the TNC
                    Dim tmDelay As Date = Now
                    ' The 100 ms pause calls DoEvents so the UI message queue keeps being
                    ' processed while the TNC handles or echoes the data.
                    Do While (Now - tmDelay).TotalMilliseconds < 100
                        Thread.Sleep(20)
                        Application.DoEvents()
                    Loop


                    Return True
                Catch ex As Exception
                    Exception("[TNCInterface.SendDataToTNC] Err: " & ex.ToString)
                    Return False
                End Try
            ' Over serial and Bluetooth this method sends nothing and returns False.
            Case "SERIAL"
                Return False
            Case "BLUETOOTH"
                Return False
            Case Else
                Exception("[TNCInterface.SendDataToTNC]  No TCPIP, serial,  or BlueTooth parameters")
                Return False
        End Select
    End Function
    ''' <summary>
    ''' The data socket is closed before the control socket. The disposed Ipports stay in the fields
    ''' until OpenTNCInterfaces replaces them.
    ''' </summary>
    Public Sub CloseTNCInterface()
        Select Case strInterfaceType
            Case "TCPIP"
                objTCPIPData.Linger = False
                objTCPIPData.Disconnect()
                objTCPIPData.Dispose()

                objTCPIPControl.Linger = False
                objTCPIPControl.Disconnect()
                objTCPIPControl.Dispose()

            Case "SERIAL"
                objSerial.Close()

            Case "BLUETOOTH"

        End Select

    End Sub

    ''' <summary>
    ''' The Main instance is kept only so complete data frames can be passed to it.
    ''' </summary>
    Sub New(ByVal objM As Main)

        objMain = objM

    End Sub
    '*************************************************************************************************
    '**                                  Private Routines                                           **
    '*************************************************************************************************
    Private Sub AppendDataToBuffer(ByRef bytNewData() As Byte, ByRef bytBuffer() As Byte)

        'Adds new data to existing buffer data
        Dim intLBufferBasePtr As Integer
        ' An empty input leaves the buffer as it is. The buffer itself must not be Nothing.
        If bytNewData.Length = 0 Then Exit Sub
        intLBufferBasePtr = bytBuffer.Length
        ' For example, a 3-byte buffer plus 2 new bytes is resized to 5, and the new bytes are
        ' copied in at index 3.
        ReDim Preserve bytBuffer((bytBuffer.Length) - 1 + bytNewData.Length)
        Array.Copy(bytNewData, 0, bytBuffer, intLBufferBasePtr, bytNewData.Length)

    End Sub
    ''' <summary>
    ''' Builds a short log text from a sent frame's first byte. For 'D' it reads a big-endian length
    ''' from bytes 2 and 3. For 'C' it drops the last two bytes and returns the text. Frames shorter
    ''' than 4 bytes, or with any other first byte, give "".
    ''' </summary>
    Private Function GetInfoFromDataCMDSent(bytSent() As Byte) As String

        If bytSent.Length < 4 Then Return ""
        If bytSent(0) = Asc("D") Then
            Return "Data (length = " & (bytSent(2) * 256 + bytSent(3)).ToString & ")"
        ElseIf bytSent(0) = Asc("C") Then
            ' The array is passed ByVal, so ReDim makes a new array for the local parameter only.
            ' The caller's bytLastCmdDataToTNC is left unchanged.
            ReDim Preserve bytSent(bytSent.Length - 3)
            Return GetString(bytSent)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' objTCPIPControl_OnDataIn ignores the Boolean result.
    ''' </summary>
    Private Function ProcessCmdFromTNC(ByVal strCMD As String) As Boolean

        If strCMD.StartsWith("VERSION") Then
            ' A VERSION reply is not raised as an event. It is queued to queSessionEvents as a
            ' line starting with "P  ".
            queSessionEvents.Enqueue("P  " & "*** ARDOP_Win TNC " & strCMD & vbLf)
            Return True
        ElseIf strCMD = "CRCFAULT" Then
            ' Each CRCFAULT increments intRetryCnt, which each command or data frame sent resets.
            ' Under 3 it is logged as a resend, otherwise as exceeded. Both paths return False.
            intRetryCnt += 1
            If intRetryCnt < 3 Then
                Exception("[TNCInterface.ProcessCmdFromTNC] CRCFAULT retry count = " & intRetryCnt.ToString & " Resend " & GetInfoFromDataCMDSent(bytLastCmdDataToTNC))
                Return False
            Else
                Exception("[TNCInterface.ProcessCmdFromTNC] CRCFAULT retry count exceeded with " & GetInfoFromDataCMDSent(bytLastCmdDataToTNC) & ",  Forcing blnTNCRDY")
                Return False
            End If
        Else

            ' All other commands, including an empty one, go to CommandFromTNC subscribers.
            RaiseEvent CommandFromTNC(strCMD)
            Return True
        End If

    End Function
    ''' <summary>
    ''' Computes a 16-bit CRC over Data(intStartIndex..intStopIndex), most significant bit first.
    ''' Each data bit is shifted into the low end of the register, and the register is XORed with
    ''' Poly whenever its top bit was set before the shift. The high byte goes to intStopIndex+1 and
    ''' the low byte to intStopIndex+2, so the caller must have room for both.
    ''' </summary>
    Private Sub GenCRC16(ByRef Data() As Byte, intStartIndex As Integer, intStopIndex As Integer, Optional intSeed As Integer = 65535)

        Dim Poly As Integer = 34832
        Dim RegCounter As Integer = intSeed ' &HFFFF
        Dim bytBit As Byte
        Dim blnDataBit As Boolean

        For ByteCounter As Integer = intStartIndex To intStopIndex
            For bitnum As Integer = 7 To 0 Step -1
                ' CByte(2 ^ bitnum) selects the bits from 128 down to 1, so each byte is taken
                ' from its most significant bit first.
                bytBit = Data(ByteCounter) And CByte(2 ^ bitnum)

                'Calculate new CRC Register
                If (RegCounter And 32768) = 32768 Then
                    blnDataBit = bytBit <> 0
                    'shift the register one bit to the left
                    If blnDataBit Then
                        RegCounter = 65535 And (1 + 2 * RegCounter)
                    Else
                        RegCounter = 65535 And (2 * RegCounter)
                    End If
                    ' Worked step: register 0xFFFF with data bit 0 shifts to 0xFFFE, and XOR with
                    ' 0x8810 gives 0x77EE.
                    RegCounter = RegCounter Xor Poly
                Else
                    blnDataBit = bytBit <> 0
                    'shift the register one bit to the left
                    If blnDataBit Then
                        RegCounter = 65535 And (1 + 2 * RegCounter)
                    Else
                        RegCounter = 65535 And (2 * RegCounter)
                    End If
                End If
            Next
        Next
        Data(intStopIndex + 1) = (RegCounter And &HFF00) \ &H100
        Data(intStopIndex + 2) = (RegCounter And &HFF)

    End Sub
    ''' <summary>
    ''' Repeats the GenCRC16 computation over all bytes except the last two, then returns True only
    ''' if those two bytes equal the high and low bytes of the register.
    ''' </summary>
    Private Function CheckCRC16(ByRef Data() As Byte, Optional intSeed As Integer = 65535) As Boolean

        Dim Poly As Integer = 34832
        Dim RegCounter As Integer = intSeed ' &HFFFF
        Dim bytBit As Byte
        Dim blnDataBit As Boolean

        For ByteCounter As Integer = 0 To Data.Length - 3
            For bitnum As Integer = 7 To 0 Step -1
                bytBit = Data(ByteCounter) And CByte(2 ^ bitnum)

                'Calculate new CheckSum Register
                If (RegCounter And 32768) = 32768 Then
                    blnDataBit = bytBit <> 0
                    'shift the register one bit to the left
                    If blnDataBit Then
                        RegCounter = 65535 And (1 + 2 * RegCounter)
                    Else
                        RegCounter = 65535 And (2 * RegCounter)
                    End If
                    RegCounter = RegCounter Xor Poly
                Else
                    blnDataBit = bytBit <> 0
                    'shift the register one bit to the left
                    If blnDataBit Then
                        RegCounter = 65535 And (1 + 2 * RegCounter)
                    Else
                        RegCounter = 65535 And (2 * RegCounter)
                    End If
                End If
            Next
        Next
        If Data(Data.Length - 2) = (RegCounter And &HFF00) \ &H100 Then
            If Data(Data.Length - 1) = (RegCounter And &HFF) Then
                Return True
            End If
        End If
        Return False

    End Function
    ''' <summary>
    ''' Makes one byte per character using Asc. An empty string gives a zero-length array.
    ''' </summary>
    Private Function GetBytes(strText As String) As Byte()

        Dim bytData(strText.Length - 1) As Byte

        For ptr As Integer = 0 To bytData.Length - 1
            bytData(ptr) = Asc(strText.Substring(ptr, 1))
        Next

        Return bytData

    End Function
    ''' <summary>
    ''' Converts bytes intFirst through intLast, inclusive, to text. An intLast of -1 or past the
    ''' end is clamped to the last index, and a start past the end returns "".
    ''' </summary>
    Private Function GetString(ByVal bytBuffer() As Byte, Optional intFirst As Integer = 0, Optional intLast As Integer = -1) As String

        Dim bytByte As Byte

        If intFirst > bytBuffer.GetUpperBound(0) Then Return ""
        If intLast = -1 Or intLast > bytBuffer.GetUpperBound(0) Then intLast = bytBuffer.GetUpperBound(0)

        Dim strBuffer As New System.Text.StringBuilder

        For ptr As Integer = intFirst To intLast
            bytByte = bytBuffer(ptr)
            ' Zero bytes are skipped, so {65, 0, 66} gives "AB".
            If bytByte = 0 Then Continue For
            strBuffer.Append(Chr(bytByte))
        Next

        Return strBuffer.ToString

    End Function
    '/************** nSoftware events *************************************************************************************************
    '/*********************************************************************************************************************************
    Private Sub objTCPIPControl_OnConnected(sender As Object, e As nsoftware.IPWorks.IpportConnectedEventArgs) Handles objTCPIPControl.OnConnected

    End Sub
    ''' <summary>
    ''' Adds incoming control bytes to bytTNCIBCmdBuffer, scans for CR (13), processes the text
    ''' before each CR as one command, and keeps whatever follows for the next event.
    ''' </summary>
    Private Sub objTCPIPControl_OnDataIn(sender As Object, e As nsoftware.IPWorks.IpportDataInEventArgs) Handles objTCPIPControl.OnDataIn

        '...Statics are thread safe, variables are not
        Static strTNCIBCmdBuffer As String = ""
        Static intCmdStartPtr As Integer = 0
        Static tmLastIncompleteTNCIBCmdPtrTimeout As DateTime = Now

        Dim bytInCmdBuffer() As Byte
        Dim bytRemainingBuffer() As Byte

        SyncLock objTCPIPDataLock

            Try

                '... Transfer incoming bytes to the command buffer
                If Globals.blnCMDTrace Then Log("[TCPIPControl.OnDataIn] e.TextB: " & GetString(e.TextB))
                AppendDataToBuffer(e.TextB, bytTNCIBCmdBuffer)
                ' Worked case: the buffer "BUSY TRUE" CR "PTT" gives the command "BUSY TRUE".
                ' "PTT" is kept, Continue Do rescans it, finds no CR and exits, and the flag stays
                ' True with a new timestamp until a CR arrives.
                Do ' this circular loop prevents recursion by returning and re-entering this function. NO EXIT
                    If blnProcessingTNCIBCmd = False Then
                        ' we look at each new byte received and see if we have a CR and a valid command
                        intCmdStartPtr = 0
                        blnProcessingTNCIBCmd = True
                        ' The timestamp is set only when a new scan starts. A command still
                        ' without a CR 1000 ms later therefore takes the timeout branch on a later
                        ' event.
                        tmLastIncompleteTNCIBCmdPtrTimeout = Now
                    End If

                    If blnProcessingTNCIBCmd = True And (Now - tmLastIncompleteTNCIBCmdPtrTimeout).TotalMilliseconds < 1000 Then
                        ' incomplete cmd state from previous pass
                        For ptr As Integer = intCmdStartPtr To bytTNCIBCmdBuffer.Length - 1
                            If bytTNCIBCmdBuffer(ptr) = 13 Then
                                ' find the CR and extract the cmd string
                                ReDim bytInCmdBuffer(ptr - intCmdStartPtr - 1)
                                Array.Copy(bytTNCIBCmdBuffer, intCmdStartPtr, bytInCmdBuffer, 0, bytInCmdBuffer.Length)
                                strTNCIBCmdBuffer = GetString(bytInCmdBuffer)
                                If blnCMDTrace Then Log("     Command Trace from TNC: " & strTNCIBCmdBuffer)
                                ProcessCmdFromTNC(strTNCIBCmdBuffer.Trim.ToUpper)
                                blnProcessingTNCIBCmd = False
                                ' The remaining length is Length - ptr - 1. For example, 13 bytes
                                ' with the CR at index 9 leave bytes 10 to 12.
                                ReDim bytRemainingBuffer(bytTNCIBCmdBuffer.Length - ptr - 2)
                                If bytRemainingBuffer.Length > 0 Then
                                    Array.Copy(bytTNCIBCmdBuffer, ptr + 1, bytRemainingBuffer, 0, bytRemainingBuffer.Length)
                                End If
                                bytTNCIBCmdBuffer = bytRemainingBuffer 'strip out the processed cmd and CR. Rest remains for next event processing
                                intTNCIBCmdPtr = 0
                                If bytTNCIBCmdBuffer.Length > 0 Then
                                    Continue Do ' loop to see if we have another command in the buffer (do not call this Recursivley because if we get a lot, we get a stack overflow!!
                                End If
                            End If
                        Next
                    Else
                        ' A partial command has been waiting 1000 ms or more. The fault is logged,
                        ' reported through InterfaceFault, and the parse state is reset.
                        Exception("[TNCInterface.objTCPIP.OnDataIn]2 1000 ms timeout on receivng cmd from TNC")
                        RaiseEvent InterfaceFault("FAULT Timeout on receiving cmd from TNC  buffer size=" & bytTNCIBCmdBuffer.Length.ToString)
                        bytTNCIBCmdBuffer = New Byte(1) {}
                        blnProcessingTNCIBCmd = False
                        intCmdStartPtr = 0

                    End If
                    Exit Do 'When we drop through to here we have cleared the buffer or have an incomplete cmd. no point cycling again. EXIT LOOP 
                Loop
            Catch ex As Exception
                Exception("[objTCPIPControl.OnDataIn] err: " & ex.ToString)
            End Try
        End SyncLock
    End Sub
    Private Sub objTCPIPControl_OnError(sender As Object, e As nsoftware.IPWorks.IpportErrorEventArgs) Handles objTCPIPControl.OnError

        Exception("[TNCInterface.objTCPIPControl_OnError] Err: " & e.ToString)
        ' Error code 10035 clears the control ready-to-send flag. Other errors are only logged.
        If e.ErrorCode = 10035 Then
            blnTCPIPControlRdyToSend = False
        End If

    End Sub
    Private Sub objTCPIPData_OnConnected(sender As Object, e As nsoftware.IPWorks.IpportConnectedEventArgs) Handles objTCPIPData.OnConnected

    End Sub
    ''' <summary>
    ''' Parses data frames that start with a two-byte big-endian length and passes each complete
    ''' payload to objMain. Bytes left after the last complete frame stay buffered until more data
    ''' arrives.
    ''' </summary>
    Private Sub objTCPIPData_OnDataIn(sender As Object, e As nsoftware.IPWorks.IpportDataInEventArgs) Handles objTCPIPData.OnDataIn

        Dim intLen As Integer
        Dim bytMsg() As Byte
        Dim bytInDataBuffer() As Byte

        SyncLock objTCPIPDataLock

            AppendDataToBuffer(e.TextB, bytTNCIBDataBuffer)

            ' Worked case: the buffer 00 03 41 42 43 00 01 gives one 3-byte payload and leaves 00
            ' 01. Two bytes fail the > 2 test, so they wait for more data, even when their length
            ' field is 0.
            Do While bytTNCIBDataBuffer.Length > 2 ' We have more than length byte
                intLen = (CInt(bytTNCIBDataBuffer(0)) << 8) + bytTNCIBDataBuffer(1)
                ' If the declared length is more than the bytes received so far, the loop exits
                ' and leaves the buffer as it is.
                If intLen <= bytTNCIBDataBuffer.Length - 2 Then ' We have complete Data 
                    ReDim bytMsg(intLen - 1)
                    Array.Copy(bytTNCIBDataBuffer, 2, bytMsg, 0, intLen)
                    If bytTNCIBDataBuffer.Length > intLen + 2 Then 'pass out this data, remove from buffer and look for more
                        ReDim bytInDataBuffer(bytTNCIBDataBuffer.Length - (intLen + 2) - 1)
                        Array.Copy(bytTNCIBDataBuffer, intLen + 2, bytInDataBuffer, 0, bytInDataBuffer.Length)
                        bytTNCIBDataBuffer = bytInDataBuffer
                        If blnCMDTrace Then Log("[objTCPIPData.OnDataIn]1  " & intLen.ToString & " data bytes received & appended to SessionEvents," & bytTNCIBDataBuffer.Length.ToString & " bytes remaining in buffer")

                        objMain.AppendDataToSessionEvents(bytMsg)
                    Else ' the buffer contains only this message.
                        If bytTNCIBDataBuffer.Length = intLen + 2 Then
                            If blnCMDTrace Then Log("[objTCPIPData.OnDataIn]2  " & intLen.ToString & " data bytes received & appended to SessionEvents, buffer cleared")
                            objMain.AppendDataToSessionEvents(bytMsg)
                            bytTNCIBDataBuffer = New Byte() {}
                        End If
                        Exit Do
                    End If
                Else ' leave in the buffer ready to receive the rest of the bytes
                    Exit Do
                End If
            Loop
        End SyncLock
    End Sub
    Private Sub objTCPIPData_OnError(sender As Object, e As nsoftware.IPWorks.IpportErrorEventArgs) Handles objTCPIPData.OnError

        Exception("[TNCInterface.objTCPIPData_OnError] Err: " & e.ErrorCode.ToString & ": " & e.ToString)
        ' As on the control socket, error code 10035 clears the ready flag that SendDataToTNC
        ' waits on.
        If e.ErrorCode = 10035 Then
            blnTCPIPDataRdyToSend = False
        End If

    End Sub
    Private Sub objTCPIPData_OnReadyToSend(sender As Object, e As nsoftware.IPWorks.IpportReadyToSendEventArgs) Handles objTCPIPData.OnReadyToSend
        ' Lets a waiting SendDataToTNC go ahead.
        blnTCPIPDataRdyToSend = True
    End Sub
    Private Sub objTCPIPControl_OnReadyToSend(sender As Object, e As nsoftware.IPWorks.IpportReadyToSendEventArgs) Handles objTCPIPControl.OnReadyToSend
        blnTCPIPControlRdyToSend = True
    End Sub
    'PUBLIC EVENTS
    Public Event CommandFromTNC(ByVal strCmd As String)
    Public Event ARQDataFromTNC(ByVal bytData() As Byte)
    Public Event FECGoodDataFromTNC(ByVal bytData() As Byte)
    Public Event FECFailedDataFromTNC(ByVal bytData() As Byte)
    ''' <summary>
    ''' Raised when a control command times out in objTCPIPControl_OnDataIn, with the buffer size in
    ''' the text.
    ''' </summary>
    Public Event InterfaceFault(strFault As String)

End Class
