' Stand-in for the commercial TCP client component nsoftware.IPWorks.Ipport, which no package
' registry here serves. It holds only the members that Chat1 calls and does their work over
' System.Net.Sockets: one TCP connection, read on a background thread.
Imports System.ComponentModel
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Setting Connected to True opens the socket, starts ReadLoop on its own client, and raises
''' OnConnected and then OnReadyToSend. OnDataIn, and OnError from a failed read, are raised on the
''' reader thread, not the caller's. Each reader checks its client against objClient, so after
''' Disconnect or a reconnect, an old reader's closing or failing read stays silent. Send and read
''' failures report through Fail, which also disconnects.
''' </summary>
Public Class Ipport
    Inherits Component

    Private objClient As TcpClient

    Public Property About As String = ""
    Public Property RemoteHost As String = ""
    Public Property RemotePort As Integer
    Public Property Linger As Boolean = True
    Public Property KeepAlive As Boolean
    Public Property AcceptData As Boolean = True

    Public Event OnConnected(sender As Object, e As IpportConnectedEventArgs)
    Public Event OnDataIn(sender As Object, e As IpportDataInEventArgs)
    Public Event OnError(sender As Object, e As IpportErrorEventArgs)
    Public Event OnReadyToSend(sender As Object, e As IpportReadyToSendEventArgs)

    Public Sub New()
    End Sub

    Public Sub New(container As IContainer)
        container.Add(Me)
    End Sub

    ''' <summary>
    ''' Setting True connects to RemoteHost:RemotePort and throws when that fails; setting False
    ''' closes the connection.
    ''' </summary>
    Public Property Connected As Boolean
        Get
            Return objClient IsNot Nothing AndAlso objClient.Connected
        End Get
        Set(value As Boolean)
            If Not value Then
                Disconnect()
            ElseIf Not Connected Then
                Dim objNew As New TcpClient
                Try
                    objNew.Connect(RemoteHost, RemotePort)
                Catch
                    objNew.Close()
                    Throw
                End Try
                objNew.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, KeepAlive)
                objClient = objNew
                Dim thrReader As New Thread(AddressOf ReadLoop)
                thrReader.IsBackground = True
                thrReader.Start(objNew)
                RaiseEvent OnConnected(Me, New IpportConnectedEventArgs)
                RaiseEvent OnReadyToSend(Me, New IpportReadyToSendEventArgs)
            End If
        End Set
    End Property

    Public Sub Send(bytData As Byte())
        Try
            objClient.GetStream.Write(bytData, 0, bytData.Length)
        Catch ex As Exception
            Fail(ex)
        End Try
    End Sub

    Public Sub Disconnect()
        Dim objOld As TcpClient = objClient
        objClient = Nothing
        If objOld Is Nothing Then Exit Sub
        ' Without linger the socket is reset at once instead of closed gracefully.
        If Not Linger Then objOld.LingerState = New LingerOption(True, 0)
        objOld.Close()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        Disconnect()
        MyBase.Dispose(disposing)
    End Sub

    Private Sub ReadLoop(objState As Object)
        Dim objTcp As TcpClient = CType(objState, TcpClient)
        Dim bytBuffer(4095) As Byte
        Dim intRead As Integer

        Try
            Do
                intRead = objTcp.GetStream.Read(bytBuffer, 0, bytBuffer.Length)
                If intRead = 0 Then Exit Do
                If AcceptData Then
                    Dim bytData(intRead - 1) As Byte
                    Array.Copy(bytBuffer, bytData, intRead)
                    RaiseEvent OnDataIn(Me, New IpportDataInEventArgs(bytData))
                End If
            Loop
            ' The far end closed the connection.
            If objTcp Is objClient Then Disconnect()
        Catch ex As Exception
            ' A read that fails because this side disconnected is no error.
            If objTcp Is objClient Then Fail(ex)
        End Try
    End Sub

    Private Sub Fail(ex As Exception)
        Dim objSocketError As SocketException = TryCast(If(ex.InnerException, ex), SocketException)
        RaiseEvent OnError(Me, New IpportErrorEventArgs(If(objSocketError Is Nothing, 0, objSocketError.ErrorCode), ex.Message))
        Disconnect()
    End Sub
End Class

Public Class IpportConnectedEventArgs
    Inherits EventArgs
End Class

Public Class IpportReadyToSendEventArgs
    Inherits EventArgs
End Class

Public Class IpportDataInEventArgs
    Inherits EventArgs

    Public ReadOnly Property TextB As Byte()

    Public Sub New(bytData As Byte())
        TextB = bytData
    End Sub
End Class

Public Class IpportErrorEventArgs
    Inherits EventArgs

    Private ReadOnly strDescription As String

    Public ReadOnly Property ErrorCode As Integer

    Public Sub New(intErrorCode As Integer, strText As String)
        ErrorCode = intErrorCode
        strDescription = strText
    End Sub

    Public Overrides Function ToString() As String
        Return strDescription
    End Function
End Class
