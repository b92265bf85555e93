' Stand-in for the MQTTnet 2.8 server API that MQTT.vb calls (no served package has it for net48):
' an MQTT 3.1.1 broker over TCP that takes CONNECT, PUBLISH at QoS 0 and 1, SUBSCRIBE, UNSUBSCRIBE,
' PINGREQ and DISCONNECT from several clients at once and raises the server's events with them.
' Each CONNECT's user name and password go to the options' connection validator, whose
' return code the CONNACK carries; a refused client is disconnected.
' It passes no message on to subscribers.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Threading.Tasks

Namespace MQTTnet
    Public Class MqttApplicationMessage
        Public Property Topic As String
        Public Property Payload As Byte()
    End Class

    Public Module MqttApplicationMessageExtensions
        <System.Runtime.CompilerServices.Extension>
        Public Function ConvertPayloadToString(Message As MqttApplicationMessage) As String
            Return Encoding.UTF8.GetString(Message.Payload)
        End Function
    End Module

    Public Class MqttApplicationMessageReceivedEventArgs
        Inherits EventArgs
        Public Property ClientId As String
        Public Property ApplicationMessage As MqttApplicationMessage
    End Class

    Public Class MqttFactory
        Public Function CreateMqttServer() As Server.IMqttServer
            Return New Server.MqttServer
        End Function
    End Class
End Namespace

Namespace MQTTnet.Server
    Public Class MqttClientConnectedEventArgs
        Inherits EventArgs
        Public Property ClientId As String
    End Class

    Public Class MqttClientDisconnectedEventArgs
        Inherits EventArgs
        Public Property ClientId As String
    End Class

    Public Class MqttClientSubscribedTopicEventArgs
        Inherits EventArgs
        Public Property ClientId As String
        Public Property TopicFilter As String
    End Class

    Public Class MqttClientUnsubscribedTopicEventArgs
        Inherits EventArgs
        Public Property ClientId As String
        Public Property TopicFilter As String
    End Class

    Public Class MqttConnectionValidatorContext
        Public Property Username As String
        Public Property Password As String
        Public Property ReturnCode As Protocol.MqttConnectReturnCode = Protocol.MqttConnectReturnCode.ConnectionAccepted
    End Class

    Public Class MqttServerOptions
        Public Property Port As Integer = 1883
        Public Property ConnectionBacklog As Integer = 10
        Public Property ConnectionValidator As Action(Of MqttConnectionValidatorContext)
    End Class

    Public Class MqttServerOptionsBuilder
        Private ReadOnly Options As New MqttServerOptions

        Public Function WithConnectionBacklog(Value As Integer) As MqttServerOptionsBuilder
            Options.ConnectionBacklog = Value
            Return Me
        End Function

        Public Function WithDefaultEndpointPort(Value As Integer) As MqttServerOptionsBuilder
            Options.Port = Value
            Return Me
        End Function

        Public Function WithConnectionValidator(Value As Action(Of MqttConnectionValidatorContext)) As MqttServerOptionsBuilder
            Options.ConnectionValidator = Value
            Return Me
        End Function

        Public Function Build() As MqttServerOptions
            Return Options
        End Function
    End Class

    Public Interface IMqttServer
        Event ClientConnected As EventHandler(Of MqttClientConnectedEventArgs)
        Event ClientDisconnected As EventHandler(Of MqttClientDisconnectedEventArgs)
        Event ClientSubscribedTopic As EventHandler(Of MqttClientSubscribedTopicEventArgs)
        Event ClientUnsubscribedTopic As EventHandler(Of MqttClientUnsubscribedTopicEventArgs)
        Event ApplicationMessageReceived As EventHandler(Of MqttApplicationMessageReceivedEventArgs)
        Function StartAsync(Options As MqttServerOptions) As Task
        Function StopAsync() As Task
    End Interface

    Public Class MqttServer
        Implements IMqttServer
        Public Event ClientConnected As EventHandler(Of MqttClientConnectedEventArgs) Implements IMqttServer.ClientConnected
        Public Event ClientDisconnected As EventHandler(Of MqttClientDisconnectedEventArgs) Implements IMqttServer.ClientDisconnected
        Public Event ClientSubscribedTopic As EventHandler(Of MqttClientSubscribedTopicEventArgs) Implements IMqttServer.ClientSubscribedTopic
        Public Event ClientUnsubscribedTopic As EventHandler(Of MqttClientUnsubscribedTopicEventArgs) Implements IMqttServer.ClientUnsubscribedTopic
        Public Event ApplicationMessageReceived As EventHandler(Of MqttApplicationMessageReceivedEventArgs) Implements IMqttServer.ApplicationMessageReceived
        Private Listener As TcpListener
        Private Opciones As MqttServerOptions
        Private ReadOnly Clients As New List(Of TcpClient)

        Public Function StartAsync(Options As MqttServerOptions) As Task Implements IMqttServer.StartAsync
            Opciones = Options
            Listener = New TcpListener(IPAddress.Any, Options.Port)
            Listener.Start(Options.ConnectionBacklog)
            Dim Hilo As New Thread(AddressOf Aceptar) With {.IsBackground = True}
            Hilo.Start()
            Return Task.CompletedTask
        End Function

        Public Function StopAsync() As Task Implements IMqttServer.StopAsync
            Listener.Stop()
            SyncLock Clients
                For Each Client In Clients
                    Client.Close()
                Next
            End SyncLock
            Return Task.CompletedTask
        End Function

        Private Sub Aceptar()
            Try
                While True
                    Dim Client As TcpClient = Listener.AcceptTcpClient()
                    SyncLock Clients
                        Clients.Add(Client)
                    End SyncLock
                    Dim Hilo As New Thread(Sub() Atender(Client)) With {.IsBackground = True}
                    Hilo.Start()
                End While
            Catch ex As SocketException
            Catch ex As ObjectDisposedException
            Catch ex As InvalidOperationException
            End Try
        End Sub

        ''' <summary>
        ''' Reads the client's packets (fixed header, remaining length, body) until DISCONNECT or a closed connection.
        ''' </summary>
        Private Sub Atender(Client As TcpClient)
            Dim ClientId As String = ""
            Dim Flujo As NetworkStream = Client.GetStream()
            Try
                Do
                    Dim Cabecera As Integer = Flujo.ReadByte()
                    If Cabecera < 0 Then Exit Do
                    Dim Longitud As Integer = 0, Factor As Integer = 1, Dato As Integer
                    Do
                        Dato = Flujo.ReadByte()
                        If Dato < 0 Then Exit Try
                        Longitud += (Dato And 127) * Factor
                        Factor *= 128
                    Loop While (Dato And 128) <> 0
                    Dim Cuerpo(Longitud - 1) As Byte
                    Dim Leidos As Integer = 0
                    While Leidos < Longitud
                        Dim N As Integer = Flujo.Read(Cuerpo, Leidos, Longitud - Leidos)
                        If N = 0 Then Exit Try
                        Leidos += N
                    End While
                    Dim Pos As Integer = 0
                    Select Case Cabecera >> 4
                        Case 1 ' CONNECT: protocol name, level, flags, keep alive, client id, will, user name, password
                            Dim Banderas As Integer = Cuerpo(2 + Cuerpo(1) + 1)
                            ' The keep-alive value is skipped and never enforced here, so an idle
                            ' client stays connected, whereas MQTTnet drops a client that sends
                            ' nothing for one and a half keep-alive periods.
                            Pos = 2 + Cuerpo(1) + 4
                            ClientId = Texto(Cuerpo, Pos)
                            ' The will topic and will message are read past and dropped, so this
                            ' stub never publishes a will, whereas MQTTnet keeps it and sends it
                            ' when a client drops without DISCONNECT.
                            If (Banderas And 4) <> 0 Then Texto(Cuerpo, Pos) : Texto(Cuerpo, Pos)
                            Dim Contexto As New MqttConnectionValidatorContext
                            If (Banderas And 128) <> 0 Then Contexto.Username = Texto(Cuerpo, Pos)
                            If (Banderas And 64) <> 0 Then Contexto.Password = Texto(Cuerpo, Pos)
                            If Not IsNothing(Opciones.ConnectionValidator) Then Opciones.ConnectionValidator.Invoke(Contexto)
                            Flujo.Write({&H20, 2, 0, CByte(Contexto.ReturnCode)}, 0, 4)
                            If Contexto.ReturnCode <> Protocol.MqttConnectReturnCode.ConnectionAccepted Then Exit Do
                            RaiseEvent ClientConnected(Me, New MqttClientConnectedEventArgs With {.ClientId = ClientId})
                        Case 3 ' PUBLISH
                            Dim Qos As Integer = (Cabecera >> 1) And 3
                            Dim Topic As String = Texto(Cuerpo, Pos)
                            If Qos > 0 Then
                                ' Any QoS above 0 is answered with PUBACK here, QoS 2 included,
                                ' whereas MQTTnet answers QoS 2 with PUBREC and then waits for
                                ' PUBREL.
                                Flujo.Write({&H40, 2, Cuerpo(Pos), Cuerpo(Pos + 1)}, 0, 4)
                                Pos += 2
                            End If
                            Dim Message As New MqttApplicationMessage With {.Topic = Topic, .Payload = Cuerpo.Skip(Pos).ToArray()}
                            RaiseEvent ApplicationMessageReceived(Me, New MqttApplicationMessageReceivedEventArgs With {.ClientId = ClientId, .ApplicationMessage = Message})
                        Case 8 ' SUBSCRIBE: packet id, then filters each with its QoS
                            Dim Respuesta As New List(Of Byte) From {Cuerpo(0), Cuerpo(1)}
                            Pos = 2
                            While Pos < Longitud
                                Dim Filtro As String = Texto(Cuerpo, Pos)
                                ' The granted QoS is capped at 1, so a QoS 2 subscription is
                                ' granted 1 here, whereas MQTTnet grants QoS 2 when asked.
                                Respuesta.Add(CByte(Math.Min(Cuerpo(Pos) And 3, 1)))
                                Pos += 1
                                RaiseEvent ClientSubscribedTopic(Me, New MqttClientSubscribedTopicEventArgs With {.ClientId = ClientId, .TopicFilter = Filtro})
                            End While
                            Respuesta.InsertRange(0, {CByte(&H90), CByte(Respuesta.Count)})
                            Flujo.Write(Respuesta.ToArray(), 0, Respuesta.Count)
                        Case 10 ' UNSUBSCRIBE
                            Pos = 2
                            While Pos < Longitud
                                Dim Filtro As String = Texto(Cuerpo, Pos)
                                RaiseEvent ClientUnsubscribedTopic(Me, New MqttClientUnsubscribedTopicEventArgs With {.ClientId = ClientId, .TopicFilter = Filtro})
                            End While
                            Flujo.Write({&HB0, 2, Cuerpo(0), Cuerpo(1)}, 0, 4)
                        Case 12 ' PINGREQ
                            Flujo.Write({&HD0, 0}, 0, 2)
                        Case 14 ' DISCONNECT
                            Exit Do
                    End Select
                Loop
            Catch ex As IOException
            Catch ex As ObjectDisposedException
            Finally
                Client.Close()
                SyncLock Clients
                    Clients.Remove(Client)
                End SyncLock
                RaiseEvent ClientDisconnected(Me, New MqttClientDisconnectedEventArgs With {.ClientId = ClientId})
            End Try
        End Sub

        ''' <summary>
        ''' A UTF-8 string with its two-byte length, read at Pos, which moves past it.
        ''' </summary>
        Private Shared Function Texto(Datos As Byte(), ByRef Pos As Integer) As String
            Dim Largo As Integer = Datos(Pos) * 256 + Datos(Pos + 1)
            Dim Valor As String = Encoding.UTF8.GetString(Datos, Pos + 2, Largo)
            Pos += 2 + Largo
            Return Valor
        End Function
    End Class
End Namespace

Namespace MQTTnet.Protocol
    ''' <summary>
    ''' Only two return codes exist here. MQTTnet's enum also has 1, 2, 3 and 5, for an unacceptable
    ''' protocol version, a rejected identifier, an unavailable server and not authorized.
    ''' </summary>
    Public Enum MqttConnectReturnCode
        ConnectionAccepted = 0
        ConnectionRefusedBadUsernameOrPassword = 4
    End Enum
End Namespace
