' Moves commands and data between the program and a TNC, over a pair of TCP sockets or, for setup,
' a serial port. One of the three setter methods picks the interface type and its address.
' OpenTNCInterfaces then connects a control socket on the given port and a data socket on the next
' port, or opens the serial port and waits for "RDY". Outgoing commands are framed as "C:" text
' ending in a carriage return. Outgoing data is framed as "D:" plus a two-byte length, and a
' CRC-16 is appended only when the interface is not TCPIP. Both receive handlers share one lock
' and keep partial frames buffered between calls: complete "c:" commands go to ProcessCmdFromTNC,
' and length-prefixed data frames go to Main.
Imports System.IO.Ports
Imports System.Threading.Thread
Imports System.Text

Public Class TNCInterface
#Region "TNCInterface"


	' Handles data interface with TNC.
	'			  Sends commands or data to TNC.  
	'			  Passes commands from TNC to the session handler
	'			  and data from TNC to SessionEvents.


	Public Event CommandFromTNC As CommandFromTNCEventHandler
	Public Event ARQDataFromTNC As ARQDataFromTNCEventHandler
	Public Event FECGoodDataFromTNC As FECGoodDataFromTNCEventHandler
	Public Event FECFailedDataFromTNC As FECFailedDataFromTNCEventHandler
	Public Event InterfaceFault As InterfaceFaultEventHandler
	''' <summary>
	''' Declared WithEvents, so assigning a new Ipport to these variables in OpenTNCInterfaces moves
	''' the Handles subs below onto the new object.
	''' </summary>
	WithEvents objTCPIPControl As New nsoftware.IPWorks.Ipport
	WithEvents objTCPIPData As New nsoftware.IPWorks.Ipport
	WithEvents objSerial As New SerialPort


	Private objMain As Main
	''' <summary>
	''' Created but not locked in the shown code. Both receive handlers lock objTCPIPDataLock
	''' instead.
	''' </summary>
	Dim objTCPIPCmdLock As New Object
	Dim objTCPIPDataLock As New Object
	Dim strInterfaceType As String = ""
	Dim strTCPIPAddress As String    'Property
	Dim strSerialPort As String   'Property
	Dim strBlueToothPairing As String   'Property
	Private strTNCResponse As String
	''' <summary>
	''' Parsing state for the inbound buffers. intTNCIBCmdPtr is where the "c:" search starts and is
	''' reset to 0 each time a command is removed.
	''' </summary>
	Dim intTNCIBDataPtr As Integer = 0
	Dim intTNCIBCmdPtr As Integer = 0
	Dim intTCPIPPort As Integer
	Dim intSerialBaud As Integer
	Dim intRetryCnt As Integer
	Dim blnTCPIPInterface As Boolean = False
	Dim blnSerialInterface As Boolean = False
	Dim blnBlueToothInterface As Boolean = False
	''' <summary>
	''' Set by OnReadyToSend and cleared on socket error 10035. SendDataToTNC waits on the data flag
	''' before sending.
	''' </summary>
	Dim blnTCPIPDataRdyToSend As Boolean = False
	Dim blnTCPIPControlRdyToSend As Boolean = False
	''' <summary>
	''' True once a "c:" prefix has been found in the command buffer and its closing carriage return
	''' has not yet arrived.
	''' </summary>
	Dim blnCmdOpen As Boolean = False
	Dim bytTNCIBCmdBuffer() As Byte = Nothing
	Dim bytTNCIBDataBuffer() As Byte = Nothing
	''' <summary>
	''' Last framed command or data block sent. GetInfoFromDataCMDSent describes it when a CRCFAULT
	''' is reported.
	''' </summary>
	Dim bytLastCmdDataToTNC() As Byte = Nothing

	Public ReadOnly Property InterfaceType As String
		Get
			Return strInterfaceType
		End Get
	End Property

	Public ReadOnly Property TNCResponse As String
		Get
			Return strTNCResponse
		End Get
	End Property

	Public ReadOnly Property Connected() As Boolean
		Get
			' Set by whichever setter method ran last. It is an empty string until one is called,
			' which falls to Case Else.
			Select Case strInterfaceType
				Case "TCPIP"
					If IsNothing(objTCPIPControl) Then Return (False)
					If IsNothing(objTCPIPData) Then Return (False)
					' The link counts as connected only when both the control and data sockets are
					' up.
					Return (objTCPIPControl.Connected And objTCPIPData.Connected)

				Case "SERIAL"
				Case "BLUETOOTH"

				Case Else
					Return False
			End Select
		End Get
	End Property

	Public Sub TCPIPProperties(ByVal strAddress As String, ByVal intPort As Integer)
		strTCPIPAddress = strAddress
		intTCPIPPort = intPort
		strInterfaceType = "TCPIP"
	End Sub
	Public Sub SerialProperties(ByVal strComPort As String, ByVal intBaud As Integer)
		strSerialPort = strComPort
		intSerialBaud = intBaud
		strInterfaceType = "SERIAL"
	End Sub
	Public Sub BluetoothProperties(ByVal strPairing As String)
		strBlueToothPairing = strPairing
		strInterfaceType = "BLUETOOTH"
	End Sub

	''' <summary>
	''' The receive buffers and the open-command flag are cleared first, so bytes left from an
	''' earlier connection are never parsed as the start of a new frame. The clearing also gives
	''' AppendDataToBuffer a non-Nothing array to extend.
	''' </summary>
	Public Function OpenTNCInterfaces() As Boolean
		bytTNCIBCmdBuffer = New Byte() {}
		blnCmdOpen = False
		bytTNCIBDataBuffer = New Byte() {}

		Select Case strInterfaceType
			Case "TCPIP"
				If IsNothing(objTCPIPControl) = False Then
					objTCPIPControl.Linger = False
					objTCPIPControl.Connected = False
					objTCPIPControl.Dispose()
					objTCPIPControl = Nothing
				End If
				' A fresh socket is built on every open rather than reusing the disposed one.
				objTCPIPControl = New nsoftware.IPWorks.Ipport
				' One deadline covers both connects: whatever time the control socket takes is
				' deducted from the data socket's 10 seconds.
				Dim dttCmdTimeout As DateTime = Now
				While Now.Subtract(dttCmdTimeout).TotalSeconds < 10
					Try
						objTCPIPControl.Connected = False
						Sleep(100)
						objTCPIPControl.Linger = True  ' was False, chg 20Jan14 to all quick close
						objTCPIPControl.KeepAlive = True
						objTCPIPControl.AcceptData = True  'Would negate the necessity for polling but service exception on rcvng a >2000char pkt
						objTCPIPControl.RemoteHost = strTCPIPAddress
						objTCPIPControl.RemotePort = intTCPIPPort
						' A failed connect throws and is swallowed, so the loop retries about
						' every 200 ms until the deadline.
						objTCPIPControl.Connected = True
					Catch
					End Try
					If objTCPIPControl.Connected = True Then
						If IsNothing(objTCPIPData) = False Then
							objTCPIPData.Linger = False
							objTCPIPData.Connected = False
							objTCPIPData.Dispose()
							objTCPIPData = Nothing
						End If
						objTCPIPData = New nsoftware.IPWorks.Ipport
						' The data socket is attempted only after the control socket reports
						' connected. Each attempt takes roughly 1.1 seconds because of the two
						' sleeps.
						While Now.Subtract(dttCmdTimeout).TotalSeconds < 10
							Try
								objTCPIPData.Connected = False
								Sleep(100)
								objTCPIPData.Linger = True  ' was False, chg 20Jan14 to all quick close
								objTCPIPData.KeepAlive = True
								objTCPIPData.AcceptData = True  'Would negate the necessity for polling but serviceException with large packets 2000 char
								objTCPIPData.RemoteHost = strTCPIPAddress
								' The data channel always uses the control port plus one, e.g.
								' port P for commands and P+1 for data.
								objTCPIPData.RemotePort = intTCPIPPort + 1
								objTCPIPData.Connected = True
								Sleep(1000)
							Catch
							End Try
							If objTCPIPData.Connected = True Then Exit While
						End While
						'When connected, the TNC poll timer then picks up the connection state ans sends the INITIALIZE command
						Return (objTCPIPControl.Connected And objTCPIPData.Connected)
					End If
					Sleep(100)
				End While
				' Reached only when the control socket never connected within 10 seconds.
				If objTCPIPControl.Connected = False Then
					objTCPIPControl.Linger = False
					Sleep(100)
				End If
				If objTCPIPData.Connected = False Then
					objTCPIPData.Linger = False
					Sleep(100)
				End If
				Exceptions("[TNCInterface.OpenTNCInterface] 10 sec Timeout. Could not connect to TNC TCPIP Ports " & intTCPIPPort.ToString & " and " & (intTCPIPPort + 1).ToString)
				Return (False)

			Case "SERIAL"
				If IsNothing(objSerial) Then objSerial = New SerialPort
				objSerial.PortName = strSerialCOMport
				objSerial.BaudRate = intSerialBaud
				objSerial.Parity = Parity.None
				objSerial.StopBits = StopBits.One
				Try
					objSerial.Open()
				Catch ex As Exception
					Exception("[OpenTNCInterface.EnableHostLink]  Serial link startup, Err: " & ex.ToString)
					Return (False)
				End Try
				' Text is accumulated across reads, so an "RDY" split between two reads is still
				' found.
				Dim strSerialRead As String = objSerial.ReadExisting
				Dim dttReadTimeout As DateTime = Now
				While Now.Subtract(dttReadTimeout).TotalSeconds < 10
					Try
						strSerialRead = strSerialRead & objSerial.ReadExisting
					Catch
					End Try
					If strSerialRead.IndexOf("RDY") <> -1 Then
						Return (True)
					End If
					Sleep(100)
				End While
				Exceptions("[TNCInterface.OpenTNCInterface (serial)] RDY Response 10 sec Timeout")
				Return (False)

			Case "BLUETOOTH"
		End Select
	End Function

	Public Function SendCommandToTNC(ByVal strCommand As String) As Boolean
		' Each command is trimmed and upper-cased, then sent as "C:" + text + CR, one byte per
		' character.
		Dim bytCMDToTNC As Byte() = GetBytes("C:" & strCommand.Trim.ToUpper & Chr(13))

		If strInterfaceType <> "TCPIP" Then
			' Grows the array by two bytes for the CRC. The CRC covers from index 2 (after "C:")
			' through the carriage return, e.g. "C:PING"+CR is 7 bytes, the CRC covers indexes 2
			' to 6, and the frame grows to 9 bytes.
			ReDim Preserve bytCMDToTNC(bytCMDToTNC.Length + 1)     'Calc & append CRC for non-TCPIP Interfaces
			GenCRC16(bytCMDToTNC, 2, bytCMDToTNC.Length - 3)
		End If
		' Saving the frame and zeroing the retry count lets ProcessCmdFromTNC count CRCFAULT
		' replies against this send.
		bytLastCmdDataToTNC = bytCMDToTNC
		intRetryCnt = 0

		Select Case strInterfaceType
			Case "TCPIP"
				' Cleared before sending so that TNCResponse holds the reply that
				' ProcessCmdFromTNC stores next.
				strTNCResponse = ""
				Try
					If objTCPIPControl Is Nothing Then
						Exception("[TNCInterface.SendCommandToTNC] TCPIPControl was nothing")
						Return False
					End If
					If objTCPIPControl.Connected = False Then
						Exception("[TNCInterface.SendCommandToTNC] TCPIPControl was not Connected")
						Return False
					End If
					objTCPIPControl.Send(bytCMDToTNC) :  Return (True)
				Catch ex As Exception
					Exception("[TNCInterface.SendCommandToTNC] Err: " & ex.ToString)
					Return False
				End Try

			Case "SERIAL"

			Case "BLUETOOTH"
		End Select
	End Function

	Public Function SendDataToTNC(ByVal bytData() As Byte) As Boolean
		'Sends data to TNC.  Prepends length and appends CRC.  

		Dim bytDataToTNC(4 + bytData.Length + 2 - 1) As Byte
		System.Array.Copy(bytData, 0, bytDataToTNC, 4, bytData.Length)
		bytDataToTNC(0) = Asc("D")
		bytDataToTNC(1) = Asc(":")
		' The length is big-endian and only its low 16 bits are kept, e.g. 300 gives bytes 1 and
		' 44.
		bytDataToTNC(2) = (bytData.Length And &HFF00) >> 8
		bytDataToTNC(3) = bytData.Length And &HFF
		If Not strInterfaceType = "TCPIP" Then
			' The CRC covers the length bytes and the payload (indexes 2 to n+3) and is written at
			' indexes n+4 and n+5.
			GenCRC16(bytDataToTNC, 2, bytData.Length + 3)
		Else
			' On TCPIP the two CRC slots are dropped instead, e.g. 11 bytes become 9.
			ReDim Preserve bytDataToTNC(bytDataToTNC.Length - 3)
		End If
		bytLastCmdDataToTNC = bytDataToTNC
		intRetryCnt = 0

		Select Case strInterfaceType
			Case "TCPIP"
				Try

					If objTCPIPData Is Nothing Then
						Exception("[TNCInterface.SendDataToTNC] TCPIPData was nothing")
						Return False
					End If
					If Not objTCPIPData.Connected Then
						Exception("[TNCInterface.SendDataToTNC] TCPIPData was not Connected")
						Return False
					End If
					If Not blnTCPIPDataRdyToSend Then
						Dim dttTimeOutStart As DateTime = Now
						' Polls every 50 ms for up to 2 seconds for the data socket's
						' ready-to-send event before giving up.
						While (Now.Subtract(dttTimeOutStart).TotalMilliseconds < 2000) And blnTCPIPDataRdyToSend = False
							Sleep(50)
						End While
						If Not blnTCPIPDataRdyToSend Then ' 20Jan14 was null test
							Exception("[TNCInterface.SendDataToTNC] TCPIPDataRdyToSend not ready after 2000 ms")
							Return (False)
						End If
					End If
					objTCPIPData.Send(bytDataToTNC)
					Dim dttWaitReady As DateTime = Now
					' After sending, messages are pumped for about 100 ms so socket events can run
					' before the caller continues.
					While Now.Subtract(dttWaitReady).TotalMilliseconds < 100
						Sleep(20)
						Application.DoEvents()
					End While
					Return (True)
				Catch ex As Exception
					Exception("[TNCInterface.SendDataToTNC] Err: " & ex.ToString)
					Return False
				End Try

			Case "SERIAL"

			Case "BLUETOOTH"
				Return False

			Case Else
				Exception("[TNCInterface.SendDataToTNC]  No TCPIP, serial,  or BlueTooth parameters")
		End Select
		Return False
	End Function

	Public Sub CloseTNCInterface()
		Select Case strInterfaceType
			Case "TCPIP"
				' The data socket is closed before the control socket. Linger is turned off before
				' each disconnect.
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

	Public Sub New(ByVal objM As Main)
		objMain = objM
	End Sub

	''' <summary>
	''' The buffer is passed ByRef because ReDim Preserve allocates a new array, and the caller's
	''' field must point to it. Empty input leaves the buffer untouched. The buffer must not be
	''' Nothing.
	''' </summary>
	Private Sub AppendDataToBuffer(ByRef bytNewData() As Byte, ByRef bytBuffer() As Byte)
		If bytNewData.Length = 0 Then Exit Sub
		Dim intCurrentBytes As Integer = bytBuffer.Length
		ReDim Preserve bytBuffer(bytBuffer.Length + bytNewData.Length - 1)
		System.Array.Copy(bytNewData, 0, bytBuffer, intCurrentBytes, bytNewData.Length)
	End Sub

	Private Function GetInfoFromDataCMDSent(ByVal bytSent() As Byte) As String
		If bytSent.Length < 4 Then Return ""
		If bytSent(0) = Asc("D") Then
			' For a data frame, bytes 2 and 3 are read back as the big-endian length.
			Dim intLen As Integer = bytSent(2) * 256 + bytSent(3)
			Return "Data (length = " & intLen.ToString & ")"
		ElseIf bytSent(0) = Asc("C") Then
			' ReDim Preserve allocates a new array here, so this trims only the local copy,
			' dropping the last two bytes (the CRC slots) before the text is rebuilt.
			' bytLastCmdDataToTNC keeps its full frame.
			ReDim Preserve bytSent(bytSent.Length - 3)
			Return GetString(bytSent)
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' Receives commands already trimmed and upper-cased by the control handler. Every command is
	''' stored as TNCResponse before branching.
	''' </summary>
	Private Function ProcessCmdFromTNC(ByVal strCMD As String) As Boolean
		strTNCResponse = strCMD
		' Any command beginning with "FAULT" is queued as a session event line prefixed with "R".
		' "CRCFAULT" does not match this test and falls to the next branch.
		If strCMD.StartsWith("FAULT") Then
			queSessionEvents.Enqueue("R  *** ARDOP_Win TNC FAULT!: " & strCMD & vbLf)
			Return (True) ': return true to resume the TNC shutdown
		ElseIf strCMD = "CRCFAULT" Then
			' The count was zeroed by the last SendCommandToTNC or SendDataToTNC, so the 1st and
			' 2nd CRCFAULT log a resend, and the 3rd and later log that the limit was exceeded.
			intRetryCnt = intRetryCnt + 1
			If intRetryCnt < 3 Then
				Exception("[TNCInterface.ProcessCmdFromTNC] CRCFAULT retry count = " & intRetryCnt.ToString & " Resend " & GetInfoFromDataCMDSent(bytLastCmdDataToTNC))
				Return (False)   ': return false to retry 
			Else
				Exception("[TNCInterface.ProcessCmdFromTNC] CRCFAULT retry count exceeded with " & GetInfoFromDataCMDSent(bytLastCmdDataToTNC) & ",  Forcing blnTNCRDY")
				Return (False)   ': ret false so rtry and if retry fails, ret flase again and forces rdy
			End If
		Else
			'Pass all other cmds to session handler 
			'           Session handler will be responsible for stting Tnc response state machine output state
			'           Alerts may be sent by with the ARDOP/PTT command so queing may be required
			RaiseEvent CommandFromTNC(strCMD)
			Return (True)
		End If
	End Function

	'Lifted from ARDOP's Tnc.c
	Private Sub GenCRC16(ByRef Data() As Byte, ByVal intStartIndex As Integer, ByVal intStopIndex As Integer, Optional ByVal intSeed As Integer = &HFFFF)
		Dim CRC As Integer, intPoly As Integer
		Dim blnDataBit As Boolean
		Dim intIndex As Integer
		Dim j As Integer

		' The register shifts left one bit at a time, most significant data bit first. The
		' incoming data bit enters at bit 0, the result is masked to 16 bits, and it is XORed with
		' &H8820 whenever bit 15 was set before the shift.
		intPoly = &H8820
		CRC = intSeed
		For intIndex = intStartIndex To intStopIndex
			For j = 7 To 0 Step -1
				' Set blnDataBit flag from the current data bit      
				blnDataBit = Data(intIndex) And CByte(2 ^ j)
				If (CRC And &H8000) = &H8000 Then
					If blnDataBit Then CRC = &HFFFF And (1 + (2 * CRC)) Else CRC = &HFFFF And (2 * CRC)
					CRC = CRC Xor intPoly       ' <- exclusive or
				Else
					If blnDataBit Then CRC = &HFFFF And (1 + (2 * CRC)) Else CRC = &HFFFF And (2 * CRC)
				End If
			Next j
		Next intIndex
		' The CRC is stored high byte first, directly after intStopIndex, so the array needs two
		' spare slots past that index.
		Data(intStopIndex + 1) = (CRC And &HFF00) \ 256
		Data(intStopIndex + 2) = CRC And &HFF

	End Sub

	''' <summary>
	''' Runs the same register over every byte except the last two, then compares the result with
	''' those two bytes, high byte first. Both must match to return True.
	''' </summary>
	Private Function CheckCRC16(ByRef Data() As Byte, Optional ByVal intSeed As Integer = &HFFFF) As Boolean
		Dim CRC As Integer, intPoly As Integer
		Dim blnDataBit As Boolean
		Dim intIndex As Integer
		Dim j As Integer

		intPoly = &H8820
		CRC = intSeed
		For intIndex = 0 To Data.Length - 3
			For j = 7 To 0 Step -1
				' Set blnDataBit flag from the current data bit      
				blnDataBit = Data(intIndex) And CByte(2 ^ j)
				If (CRC And &H8000) = &H8000 Then
					If blnDataBit Then CRC = &HFFFF And (1 + (2 * CRC)) Else CRC = &HFFFF And (2 * CRC)
					CRC = CRC Xor intPoly       ' <- exclusive or
				Else
					If blnDataBit Then CRC = &HFFFF And (1 + (2 * CRC)) Else CRC = &HFFFF And (2 * CRC)
				End If
			Next j
		Next intIndex
		If Data((Data.Length - 2)) = (CRC And &HFF00) \ 256 Then
			If Data((Data.Length - 1)) = (CRC And &HFF) Then Return (True) ' Transfer was okay
		End If
		Return (False)
	End Function


	Private Function GetBytes(ByVal strText As String) As Byte()
		' Produces one byte per character using Asc. An empty string gives an empty array.
		Dim bytBuffer(strText.Length - 1) As Byte
		For i As Integer = 0 To bytBuffer.Length - 1
			bytBuffer(i) = Asc(strText.Substring(i, 1))
		Next i
		Return (bytBuffer)
	End Function

	''' <summary>
	''' Converts bytes back to characters from intFirst through intLast, where -1 means the end of
	''' the array. Zero bytes are skipped, and an empty array or an intFirst past the end returns
	''' "".
	''' </summary>
	Private Function GetString(ByVal bytBuffer() As Byte, Optional ByVal intFirst As Integer = 0, Optional ByVal intLast As Integer = -1) As String
		If intFirst > bytBuffer.GetUpperBound(0) Then Return ""
		If (intLast = -1) Or (intLast > bytBuffer.GetUpperBound(0)) Then intLast = bytBuffer.GetUpperBound(0)
		Dim strBuilder As New StringBuilder
		For i As Integer = intFirst To intLast
			Dim bytCurrent As Byte = bytBuffer(i)
			If bytCurrent = 0 Then
				Continue For
			Else : strBuilder.Append(Chr(bytCurrent))
			End If
		Next i
		Return strBuilder.ToString
	End Function

	Private Sub objTCPIPControl_OnConnected(ByVal sender As Object, ByVal e As nsoftware.IPWorks.IpportConnectedEventArgs) Handles objTCPIPControl.OnConnected
	End Sub

	Private Sub objTCPIPControl_OnDataIn(ByVal sender As Object, ByVal e As nsoftware.IPWorks.IpportDataInEventArgs) Handles objTCPIPControl.OnDataIn
		' These Static locals keep a partly received command's start index and start time between
		' OnDataIn calls, because a command can arrive split over several reads.
		Static strCtrl As String = ""
		Static intOpenCmdIndex As Integer = 0
		Static dttStartCmd As DateTime = Now

		' The data handler takes the same lock, so control and data bytes are never parsed at the
		' same time.
		SyncLock objTCPIPDataLock     'Don't allow poll timer to do anything until all deque & handling is complete

			Dim bytTNCCmdFromTNC() As Byte
			Dim bytOtherData() As Byte

			Try
				AppendDataToBuffer(e.TextB, bytTNCIBCmdBuffer)

				While True
					If blnCmdOpen = False Then
						' Incoming commands use a lower-case "c:" prefix. The search stops one
						' byte short of the end so that i + 1 stays in range.
						For i As Integer = intTNCIBCmdPtr To bytTNCIBCmdBuffer.Length - 2 'Search for new cmd or datastart 
							If bytTNCIBCmdBuffer(i) = Asc("c") And bytTNCIBCmdBuffer(i + 1) = Asc(":") Then
								intOpenCmdIndex = i
								blnCmdOpen = True
								dttStartCmd = Now
								Exit For
							End If
						Next
					End If
					' A partly received command may wait for further reads for up to 1 second from
					' when its prefix was seen. The timeout is checked only when new control bytes
					' arrive.
					If blnCmdOpen = True And (Now.Subtract(dttStartCmd).TotalMilliseconds < 1000) Then
						For intNewIBCmdPtr As Integer = (intOpenCmdIndex) To bytTNCIBCmdBuffer.Length - 1      'Find <CR> response terminator
							If bytTNCIBCmdBuffer(intNewIBCmdPtr) = 13 Then 'Cmd terminated
								' The command is the text between the prefix and the carriage
								' return, e.g. "c:RDY"+CR with the prefix at index 0 and the
								' carriage return at index 5 gives an upper bound of 2, so 3
								' bytes.
								ReDim bytTNCCmdFromTNC(intNewIBCmdPtr - intOpenCmdIndex - 3)   'cmd minus prefix
								Array.Copy(bytTNCIBCmdBuffer, intOpenCmdIndex + 2, bytTNCCmdFromTNC, 0, bytTNCCmdFromTNC.Length)
								strCtrl = GetString(bytTNCCmdFromTNC)
								If blnCMDTrace Then Log("[TCPIPControl.OnDataIn] Cmd: " & strCtrl & " from TNC")
								ProcessCmdFromTNC(strCtrl.Trim.ToUpper)
								blnCmdOpen = False

								'Shorten the buffer
								ReDim bytOtherData(bytTNCIBCmdBuffer.Length - intNewIBCmdPtr - 2)   ' Remainder of IBCmd$ is other data(not part of cmd)
								If bytOtherData.Length > 0 Then Array.Copy(bytTNCIBCmdBuffer, intNewIBCmdPtr + 1, bytOtherData, 0, bytOtherData.Length)
								bytTNCIBCmdBuffer = bytOtherData
								intTNCIBCmdPtr = 0
								If bytTNCIBCmdBuffer.Length > 0 Then
									' Bytes left after a command may hold the next command, so
									' parsing starts over from the prefix search.
									Continue While
								End If
							End If
						Next intNewIBCmdPtr
					ElseIf blnCmdOpen = True Then
						Exception("[TNCInterface.objTCPIP.OnDataIn]2 1000 ms timeout on receivng cmd from TNC")
						RaiseEvent InterfaceFault("FAULT Timeout on receiving cmd from TNC  buffer size=" & bytTNCIBCmdBuffer.Length.ToString)
						' On timeout the buffer is replaced and the open command is dropped, and
						' an InterfaceFault event reports the buffer size.
						ReDim bytTNCIBCmdBuffer(1)
						blnCmdOpen = False
						intOpenCmdIndex = 0
					End If
					Exit While
				End While
			Catch ex As Exception
				Exception("[objTCPIPControl.OnDataIn] err: " & ex.ToString)
			End Try
		End SyncLock
	End Sub

	Private Sub objTCPIPControl_OnError(sender As Object, e As nsoftware.IPWorks.IpportErrorEventArgs) Handles objTCPIPControl.OnError
		Exception("[TNCInterface.objTCPIPControl_OnError] Err: " & e.ToString)
		' Error code 10035 clears the ready flag, so later sends wait for the next OnReadyToSend.
		If e.ErrorCode = 10035 Then blnTCPIPControlRdyToSend = False
	End Sub

	Private Sub objTCPIPData_OnConnected(ByVal sender As Object, ByVal e As nsoftware.IPWorks.IpportConnectedEventArgs) Handles objTCPIPData.OnConnected
	End Sub

	Public Delegate Sub CommandFromTNCEventHandler(ByVal strCmd As String)
	Public Delegate Sub ARQDataFromTNCEventHandler(ByVal bytData() As Byte)
	Public Delegate Sub FECGoodDataFromTNCEventHandler(ByVal bytData() As Byte)
	Public Delegate Sub FECFailedDataFromTNCEventHandler(ByVal bytData() As Byte)
	Public Delegate Sub InterfaceFaultEventHandler(ByVal strFault As String)

	Private Sub objTCPIPData_OnDataIn(ByVal sender As Object, ByVal e As nsoftware.IPWorks.IpportDataInEventArgs) Handles objTCPIPData.OnDataIn

		SyncLock objTCPIPDataLock

			Dim intLen As Integer

			AppendDataToBuffer(e.TextB, bytTNCIBDataBuffer)
			' At least 5 bytes must be buffered before a frame is examined, so a frame with zero
			' payload length waits for more bytes.
			While bytTNCIBDataBuffer.Length > 4  		'Check if more than the msg length and CRC in the buffer
				' Bytes 2 and 3 hold a big-endian payload length, and the payload starts at index
				' 4. A length of 5 needs 9 buffered bytes. A short frame stays in the
				' buffer until later reads complete it.
				intLen = (CInt(bytTNCIBDataBuffer(2)) << 8) + bytTNCIBDataBuffer(3)
				' Bytes 0 and 1 are not checked and no CRC is read. A frame is taken as soon as
				' its payload is fully buffered.
				If intLen <= bytTNCIBDataBuffer.Length - 4 Then

					Dim bytData() As Byte
					ReDim bytData(intLen - 1)
					Array.Copy(bytTNCIBDataBuffer, 4, bytData, 0, intLen)            ' Process the message

					' Bytes after this frame are moved to a new buffer and the loop continues, so
					' one read can deliver several frames.
					If bytTNCIBDataBuffer.Length > intLen + 4 Then    'Clear the processed data but do not clear any extra message data in the Q
						Dim bytInDataBuffer(bytTNCIBDataBuffer.Length - (intLen + 4) - 1) As Byte
						Array.Copy(bytTNCIBDataBuffer, intLen + 4, bytInDataBuffer, 0, bytInDataBuffer.Length)
						bytTNCIBDataBuffer = bytInDataBuffer
						If blnCMDTrace Then Log("[objTCPIPData.OnDataIn]1  " & intLen.ToString & " data bytes received & appended to SessionEvents," & bytTNCIBDataBuffer.Length.ToString & " bytes remaining in buffer")

					ElseIf bytTNCIBDataBuffer.Length = intLen + 4 Then    'There is no extra message data
						If blnCMDTrace Then Log("[objTCPIPData.OnDataIn]2  " & intLen.ToString & " data bytes received & appended to SessionEvents, buffer cleared")
						' Leaves an empty array rather than Nothing, so AppendDataToBuffer can
						' extend it on the next read.
						ReDim bytTNCIBDataBuffer(-1)
					End If

					'Send the accumulated events to the session hanlder
					objMain.AppendDataToSessionEvents(bytData)

				Else
					Exit While
				End If
			End While
		End SyncLock
	End Sub

	Private Sub objTCPIPData_OnError(ByVal sender As Object, ByVal e As nsoftware.IPWorks.IpportErrorEventArgs) Handles objTCPIPData.OnError
		Exception("[TNCInterface.objTCPIPData_OnError] Err: " & e.ErrorCode.ToString & ": " & e.ToString)
		' Same rule as the control socket: error 10035 makes SendDataToTNC wait for the next ready
		' event.
		If e.ErrorCode = 10035 Then blnTCPIPDataRdyToSend = False
	End Sub

	Private Sub objTCPIPData_OnReadyToSend(ByVal sender As Object, ByVal e As nsoftware.IPWorks.IpportReadyToSendEventArgs) Handles objTCPIPData.OnReadyToSend
		'Windows has signalled it is able to send.
		blnTCPIPDataRdyToSend = True
	End Sub

	Private Sub objTCPIPControl_OnReadyToSend(sender As Object, e As nsoftware.IPWorks.IpportReadyToSendEventArgs) Handles objTCPIPControl.OnReadyToSend
		blnTCPIPControlRdyToSend = True
	End Sub

#End Region



End Class
