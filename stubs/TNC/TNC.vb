' Stand-in for the TNC, the sound-card modem program that Chat1 drives over TCP/IP. There is no
' modem or radio behind it: it answers VERSION, echoes every other command as its acknowledgement,
' and sends each data frame back as received ARQ data, as a far station echoing what reached it.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module TNC
    Private Const strVersion As String = "Stand-in TNC 1.0"
    ' The value of DataType.RcvdARQ in Chat1's Globals.vb.
    Private Const bytRcvdARQ As Byte = 1

    ''' <summary>
    ''' Listens on 127.0.0.1 at the port given (8515 when none is) for commands and one port above
    ''' it for data, one chat program at a time.
    ''' </summary>
    Public Sub Main(ByVal strArgs() As String)
        Dim intPort As Integer = If(strArgs.Length > 0, CInt(strArgs(0)), 8515)
        Dim objControl As New TcpListener(IPAddress.Loopback, intPort)
        Dim objData As New TcpListener(IPAddress.Loopback, intPort + 1)

        objControl.Start()
        objData.Start()
        Console.WriteLine("TNC stand-in listening on 127.0.0.1 ports " & intPort & " and " & (intPort + 1))
        Dim thrData As New Thread(Sub() Serve(objData, AddressOf ServeData))
        thrData.IsBackground = True
        thrData.Start()
        Serve(objControl, AddressOf ServeControl)
    End Sub

    Private Sub Serve(ByVal objListener As TcpListener, ByVal objHandler As Action(Of NetworkStream))
        Do
            Using objClient As TcpClient = objListener.AcceptTcpClient()
                Console.WriteLine("Connected on port " & CType(objListener.LocalEndpoint, IPEndPoint).Port)
                Try
                    objHandler(objClient.GetStream)
                Catch ex As IOException
                End Try
                Console.WriteLine("Disconnected from port " & CType(objListener.LocalEndpoint, IPEndPoint).Port)
            End Using
        Loop
    End Sub

    ''' <summary>
    ''' Commands end in CR, and each is answered with one line ending in CR.
    ''' </summary>
    Private Sub ServeControl(ByVal objStream As NetworkStream)
        Dim strCommand As String = "", intByte As Integer, strReply As String

        Do
            intByte = objStream.ReadByte
            If intByte = -1 Then Exit Do
            If intByte <> 13 Then
                strCommand &= Chr(intByte)
                Continue Do
            End If
            Console.WriteLine("Command: " & strCommand)
            strReply = If(strCommand = "VERSION", "VERSION " & strVersion, strCommand) & vbCr
            objStream.Write(Array.ConvertAll(strReply.ToCharArray, Function(c) CByte(Asc(c))), 0, strReply.Length)
            strCommand = ""
        Loop
    End Sub

    ''' <summary>
    ''' A frame is a 2-byte big-endian length and then that many bytes; the reply frame puts the
    ''' RcvdARQ type byte before the payload.
    ''' </summary>
    Private Sub ServeData(ByVal objStream As NetworkStream)
        Dim bytHeader() As Byte, bytPayload() As Byte, intLength As Integer

        Do
            bytHeader = ReadBytes(objStream, 2)
            If bytHeader Is Nothing Then Exit Do
            bytPayload = ReadBytes(objStream, bytHeader(0) * 256 + bytHeader(1))
            If bytPayload Is Nothing Then Exit Do
            Console.WriteLine("Data: " & String.Concat(Array.ConvertAll(bytPayload, Function(b) Chr(b))))

            intLength = bytPayload.Length + 1
            Dim bytFrame(intLength + 1) As Byte
            bytFrame(0) = CByte(intLength >> 8)
            bytFrame(1) = CByte(intLength And 255)
            bytFrame(2) = bytRcvdARQ
            Array.Copy(bytPayload, 0, bytFrame, 3, bytPayload.Length)
            objStream.Write(bytFrame, 0, bytFrame.Length)
        Loop
    End Sub

    ''' <summary>
    ''' Returns Nothing when the connection closes before intCount bytes arrive.
    ''' </summary>
    Private Function ReadBytes(ByVal objStream As NetworkStream, ByVal intCount As Integer) As Byte()
        Dim bytData(intCount - 1) As Byte, intRead As Integer, intGot As Integer

        Do While intGot < intCount
            intRead = objStream.Read(bytData, intGot, intCount - intGot)
            If intRead = 0 Then Return Nothing
            intGot += intRead
        Loop
        Return bytData
    End Function
End Module
