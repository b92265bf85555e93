Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' One exchange with a central over its own UDP socket, closed when the exchange ends.
''' </summary>
Public Class ClsUdpSend
    Public Event UserPacketCompleted(ByRef Udp As ClsUdpSend)
    Public Port As Integer
    Private Const TimeOut As Integer = 3000
    Private Udp As UdpClient
    Private OnlyWrite As Boolean

    ''' <summary>
    ''' Binds the socket on Port, or on the next free port, and returns the port taken.
    ''' </summary>
    Public Function Iniciar(OnlyWrite As Boolean, Port As Integer) As Integer
        Me.OnlyWrite = OnlyWrite
        While IsNothing(Udp)
            Try
                Udp = New UdpClient(Port)
            Catch ex As SocketException
                Port = Port + 1
            End Try
        End While
        Udp.Client.ReceiveTimeout = TimeOut
        Me.Port = Port
        Return Port
    End Function

    ''' <summary>
    ''' Sends the frame; unless OnlyWrite, a thread of its own waits for the reply.
    ''' </summary>
    Public Sub SendTrama(Cent As Central, Trama As Byte())
        Udp.Send(Trama, Trama.Length, Cent.Ip, Cent.Port)
        If OnlyWrite Then
            Udp.Close()
        Else
            Dim Hilo As New Thread(Sub()
                                       If Recibir().Length > 0 Then RaiseEvent UserPacketCompleted(Me)
                                   End Sub)
            Hilo.Start()
        End If
    End Sub

    ''' <summary>
    ''' Sends the frame and returns the reply, or an empty array after the timeout.
    ''' </summary>
    Public Function SendRecvTrama(Cent As Central, Trama As Byte()) As Byte()
        Udp.Send(Trama, Trama.Length, Cent.Ip, Cent.Port)
        Return Recibir()
    End Function

    Private Function Recibir() As Byte()
        Dim Remoto As New IPEndPoint(IPAddress.Any, 0)
        Try
            Return Udp.Receive(Remoto)
        Catch ex As SocketException
            Return New Byte() {}
        Finally
            Udp.Close()
        End Try
    End Function
End Class
