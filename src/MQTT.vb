Imports System.Xml
Imports MQTTnet
Imports MQTTnet.Server

''' <summary>
''' Pairs one MQTT topic with an action kind and the Central and Index numbers that MessageReceived
''' passes to Service1 when a message arrives on that topic. The constructor only copies its four
''' arguments into the public fields.
''' </summary>
Public Class GaldaroMqtt
    Public Sub New(ByVal Type As tipos, ByVal Ctr As Integer, ByVal Ind As Integer, ByVal top As String)
        Tipo = Type
        Central = Ctr
        Index = Ind
        Topic = top
    End Sub
    ''' <summary>
    ''' Values start at 0 and follow declaration order. The Select Case in MessageReceived picks the
    ''' Service1 call from this value.
    ''' </summary>
    Public Enum tipos
        Circuito = 0
        Consigna
        Escena
        Comando
        FuncionEspecial
        Condicionado
    End Enum
    Public Tipo As tipos
    Public Topic As String
    Public Central As Integer
    Public Index As Integer
End Class
Module MQTT
    ''' <summary>
    ''' Created and started in Iniciar. Cerrar stops it only while Conectado is True.
    ''' </summary>
    Private mqttServer As IMqttServer
    ''' <summary>
    ''' Turns True only after StartAsync completes and back to False only after StopAsync completes.
    ''' Iniciar and Cerrar check it to skip a repeated start or stop.
    ''' </summary>
    Public Conectado As Boolean = False
    Public Ip As String = "192.168.1.134"
    ''' <summary>
    ''' Used unless the Config node carries a numeric Port attribute. This is the port the broker
    ''' listens on.
    ''' </summary>
    Public Port As Integer = 1884
    Private Usuario, Clave As String
    ''' <summary>
    ''' Maps a topic to its last numeric payload. Each load in cargarXml rebuilds it with every
    ''' value set to 0.
    ''' </summary>
    Public SensorValue As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Maps a topic to its Central and Index, packed into a Short as Central * 1000 + Index. For
    ''' example, Central 3 and Index 25 give 3025.
    ''' </summary>
    Public VComando As New Dictionary(Of String, Short)
    ''' <summary>
    ''' Maps a topic to a gateway entry. A topic may sit in this map and in the other two at once,
    ''' and MessageReceived acts on each match.
    ''' </summary>
    Public PasarelaMqtt As New Dictionary(Of String, GaldaroMqtt)
    Private PrincipalCode As Service1
    ''' <summary>
    ''' Returns False and changes no setting when the file is missing. Otherwise it empties VComando
    ''' and SensorValue, refills them from the file and returns True. PasarelaMqtt is not changed
    ''' here.
    ''' </summary>
    Private Function cargarXml() As Boolean
        Dim file As New IO.FileInfo("C:\inetpub\wwwroot\App_Data\MQTT.xml")
        If file.Exists Then
            VComando.Clear()
            SensorValue.Clear()
            Using reader As New XmlTextReader("C:\inetpub\wwwroot\App_Data\MQTT.xml")
                ' With no resolver set, the reader fetches no external DTD or entity named in the
                ' file.
                reader.XmlResolver = Nothing
                While reader.Read()
                    ' Read also stops on end tags, and their Name matches too. End tags carry no
                    ' attributes, so every GetAttribute call on them returns Nothing.
                    Select Case reader.Name
                        Case "Config"
                            Dim tmp = reader.GetAttribute("Port")
                            Dim tmpIp = reader.GetAttribute("ip")
                            If Not IsNothing(tmpIp) Then Ip = tmpIp
                            ' User and Password are copied even when absent. A Config node without
                            ' User therefore leaves Usuario as Nothing, and the validator in
                            ' Iniciar then refuses every client.
                            Usuario = reader.GetAttribute("User")
                            Clave = reader.GetAttribute("Password")
                            If Not IsNothing(tmp) Then
                                If IsNumeric(tmp) Then
                                    Port = CInt(tmp)
                                End If
                            End If
                        Case "voice_command"
                            Dim index = reader.GetAttribute("Index")
                            Dim ctr = reader.GetAttribute("Central")
                            Dim topic = reader.GetAttribute("Topic")
                            If Not IsNothing(topic) And Not IsNothing(index) And Not IsNothing(ctr) Then
                                If IsNumeric(ctr) And IsNumeric(index) Then
                                    ' For example, Central 2 and Index 7 give 2007. CShort throws
                                    ' OverflowException above 32767, so Central 33 with Index 0
                                    ' (33000) fails. Add throws on a topic that is already loaded.
                                    ' Either exception ends the load.
                                    Dim vc As Integer = (CInt(ctr) * 1000) + CInt(index)

                                    VComando.Add(topic, CShort(vc))
                                End If
                            End If
                        Case "Sensores"
                            Dim nombre = reader.GetAttribute("Nombre")
                            Dim Tipo = reader.GetAttribute("Tipo")
                            Dim topic = reader.GetAttribute("Topic")
                            ' Tipo must be numeric and Nombre present, but only the topic is
                            ' stored, with a starting value of 0.
                            If IsNumeric(Tipo) And Not IsNothing(nombre) And Not IsNothing(topic) Then
                                SensorValue.Add(topic, 0)
                            End If
                    End Select

                End While
            End Using
            Return True
        Else
            Return False
        End If

    End Function
    Public Sub MessageReceived(ByVal SENDER As Object, ByVal MSG As MqttApplicationMessageReceivedEventArgs)
        Dim Message As String = MQTTnet.MqttApplicationMessageExtensions.ConvertPayloadToString(MSG.ApplicationMessage)
        If SensorValue.ContainsKey(MSG.ApplicationMessage.Topic) Then

            ' A non-numeric payload leaves the stored value unchanged. CInt rounds a decimal
            ' payload to the nearest integer.
            If IsNumeric(Message) Then
                SensorValue(MSG.ApplicationMessage.Topic) = CInt(Message)
            End If

        End If
        If VComando.ContainsKey(MSG.ApplicationMessage.Topic) Then
            ' Unpacks the Short by repeated subtraction. For 3025, 1000 is taken off three times,
            ' leaving Ctr 3 and Index 25. The round trip holds only for Index values from 0 to
            ' 999.
            Dim tmp As Integer = VComando(MSG.ApplicationMessage.Topic)
            Dim Ctr As Integer = 0
            While tmp > 999
                tmp -= 1000
                Ctr += 1
            End While
            PrincipalCode.SelectComando(Ctr, tmp)
        End If
        If PasarelaMqtt.ContainsKey(MSG.ApplicationMessage.Topic) Then
            Dim Pasarela = PasarelaMqtt(MSG.ApplicationMessage.Topic)
            Select Case Pasarela.Tipo
                Case GaldaroMqtt.tipos.Circuito
                    If IsNumeric(Message) Then
                        Dim llum = CInt(Message)
                        ' Levels 0 to 249 are passed on. Negative values and values of 250 or more
                        ' are dropped without notice.
                        If llum >= 0 And llum < 250 Then
                            PrincipalCode.SetCircuit(llum, Pasarela.Central, Pasarela.Index)
                        End If
                    End If

                Case GaldaroMqtt.tipos.Consigna
                    If IsNumeric(Message) Then
                        Dim cons = CInt(Message)
                        ' Set points from 0 to 64999 are passed on; anything else is dropped.
                        If cons >= 0 And cons < 65000 Then
                            PrincipalCode.SetConsigna(cons, Pasarela.Central, Pasarela.Index)
                        End If
                    End If
                Case GaldaroMqtt.tipos.Escena
                    ' The scene, command and user-function kinds ignore the payload and act on the
                    ' message's arrival alone.
                    PrincipalCode.SelectScene(Pasarela.Central, Pasarela.Index)

                Case GaldaroMqtt.tipos.Comando
                    PrincipalCode.SelectComando(Pasarela.Central, Pasarela.Index)

                Case GaldaroMqtt.tipos.FuncionEspecial
                    PrincipalCode.SelectUserFunction(Pasarela.Central, Pasarela.Index)

                Case GaldaroMqtt.tipos.Condicionado

            End Select
        End If

    End Sub
    Public Sub SuscripcionCancelada(ByVal SENDER As Object, ByVal MSG As MqttClientUnsubscribedTopicEventArgs)
    End Sub
    Public Sub NuevaSuscripcion(ByVal SENDER As Object, ByVal MSG As MqttClientSubscribedTopicEventArgs)
    End Sub
    Public Sub ClienteConectado(ByVal SENDER As Object, ByVal MSG As MqttClientConnectedEventArgs)
    End Sub
    Public Sub ClienteDesconectado(ByVal SENDER As Object, ByVal MSG As MqttClientDisconnectedEventArgs)
    End Sub
    Public Async Sub Iniciar(ByVal ser As Service1)
        PrincipalCode = ser
        ' PrincipalCode is replaced before this check. A call made while the broker runs therefore
        ' only swaps the Service1 target.
        If Conectado Then Exit Sub
        ' cargarXml runs outside the Try, so an exception while reading the file is not written to
        ' the event log by the Catch below.
        If Not cargarXml() Then Exit Sub
        Try


            Dim mqttServerOptions As MqttServerOptionsBuilder = New MqttServerOptionsBuilder
            ' Allows a queue of up to 100 pending connections.
            mqttServerOptions = mqttServerOptions.WithConnectionBacklog(100)
            mqttServerOptions = mqttServerOptions.WithDefaultEndpointPort(Port)
            ' Only clients with the User and Password of MQTT.xml's Config connect.
            mqttServerOptions = mqttServerOptions.WithConnectionValidator(Sub(c) If IsNothing(Usuario) OrElse c.Username <> Usuario OrElse c.Password <> Clave Then c.ReturnCode = MQTTnet.Protocol.MqttConnectReturnCode.ConnectionRefusedBadUsernameOrPassword)
            mqttServer = (New MqttFactory).CreateMqttServer()
            AddHandler mqttServer.ClientConnected, AddressOf ClienteConectado
            AddHandler mqttServer.ClientDisconnected, AddressOf ClienteDesconectado
            AddHandler mqttServer.ClientSubscribedTopic, AddressOf NuevaSuscripcion
            AddHandler mqttServer.ClientUnsubscribedTopic, AddressOf SuscripcionCancelada
            AddHandler mqttServer.ApplicationMessageReceived, AddressOf MessageReceived


            ' If StartAsync throws, Conectado stays False, so a later call to Iniciar tries again.
            Await mqttServer.StartAsync(mqttServerOptions.Build)
            Conectado = True
        Catch ex As Exception
            PrincipalCode.EventLog1.WriteEntry(ex.Message)
        End Try
    End Sub
    Public Async Sub Cerrar()
        If Not Conectado Then Exit Sub
        ' Cerrar is an Async Sub, so it returns to its caller at this Await. Conectado stays True
        ' until the stop finishes.
        Await mqttServer.StopAsync
        Conectado = False
    End Sub

End Module
