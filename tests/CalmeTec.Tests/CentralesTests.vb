Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit

Public Class CentralesTests
    <Fact>
    Public Sub ListenerAnswersAlarmTestAndUserPacket()
        Using Salon As New CentralPrueba("127.0.0.2", "abc"), Garaje As New CentralPrueba("127.0.0.3", "-")
            Dim Servicio As Service1 = NuevoServicio()
            Llamar(Servicio, "Timer1_Tick", Nothing, EventArgs.Empty)
            Try
                Salon.Central.Enviar("ALARMA 1")
                Assert.Equal("AlmOk 1", Salon.Espera())
                EsperaLog("Humo -> Salon")
                If Not IsNothing(FirebaseAdmin.FirebaseApp.DefaultInstance) Then FirebaseAdmin.FirebaseApp.DefaultInstance.Delete()
                File.Delete(Path.GetDirectoryName(GetType(Service1).Assembly.Location) & "\serviceAccountKey.json")
                Salon.Central.Enviar("ALARMA 2")
                Assert.Equal("AlmOk 2", Salon.Espera())
                Threading.Thread.Sleep(1000)
                Salon.Central.Enviar("TESCOM")
                Assert.Equal("COMOK", Salon.Espera())
                Salon.Central.Enviar("PK 1 2 3 4 5 6 7 8 9 10 0 9 255")
                Assert.StartsWith("UsePa 9 ", Salon.Espera())
                Assert.Equal("USEPA 1 1 2 3 4 5 6 7 8 9 10 0", Garaje.Espera())
            Finally
                Poner(Servicio, "Conectado", False)
                Servicio.receivingUdpClient.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CommandsReachTheirCentralCoded()
        Using Salon As New CentralPrueba("127.0.0.2", "abc"), Garaje As New CentralPrueba("127.0.0.3", "-")
            Dim Servicio As Service1 = NuevoServicio()
            Servicio.SelectComando(1, 2)
            Assert.Equal("COMANDO 3", Garaje.Espera())
            Servicio.SelectUserFunction(0, 0)
            Assert.Equal("DOCOMAN 1", Salon.Espera())
            Servicio.SelectScene(0, 4)
            Assert.Equal("SSCE 5", Salon.Espera())
            Servicio.SetCircuit(100, 1, 1)
            Assert.Equal("SVAL 2 101", Garaje.Espera())
            Servicio.SetConsigna(300, 0, 2)
            Assert.Equal("WCOW 3 2 45", Salon.Espera())
            Assert.Equal(300, Salon.Central.Consignas(2))
            Servicio.SetConsigna(-20, 0, 2)
            Assert.Equal("WCOW 3 255 237", Salon.Espera())
        End Using
    End Sub

    <Fact>
    Public Sub HistoricHoldsEachCentralsSensors()
        Using Salon As New CentralPrueba("127.0.0.2", "abc", 215, 1000, -3), Garaje As New CentralPrueba("127.0.0.3", "-", 42)
            Dim Servicio As Service1 = NuevoServicio()
            Assert.True(Servicio.CreaHistorico())
            Dim Centrales = UltimoHistorico(Fecha()).Elements("Central").ToDictionary(Function(c) c.@IP, Function(c) String.Join(" ", c.Elements("Sensor").Select(Function(s) s.@Value)))
            Assert.Equal("215 1000 -3", Centrales("127.0.0.2"))
            Assert.Equal("42", Centrales("127.0.0.3"))
        End Using
    End Sub

    <Fact>
    Public Sub WeatherReachesEveryCentral()
        Using Salon As New CentralPrueba("127.0.0.2", "abc"), Garaje As New CentralPrueba("127.0.0.3", "-")
            Dim Servicio As Service1 = NuevoServicio()
            Dim Hora As String = "periodo=""" & Date.Now.ToString("HH") & """"
            File.WriteAllText("forecast.xml", "<root><prediccion><dia fecha=""" & Date.Today.ToString("yyyy-MM-dd") & """ orto=""08:24"" ocaso=""17:51"">" &
                "<precipitacion " & Hora & ">2.6</precipitacion><temperatura " & Hora & ">-2</temperatura><humedad_relativa " & Hora & ">85</humedad_relativa>" &
                "<viento " & Hora & "><direccion>SO</direccion><velocidad>12</velocidad></viento></dia></prediccion></root>")
            Meteo.FileMeteo = "forecast.xml"
            Meteo.GetMeteo()
            Servicio.SendMeteo()
            Assert.Equal("METEO 17 51 8 24 85 6 12 26 3 254", Salon.Espera())
            Assert.StartsWith("METEO", Garaje.Espera())
        End Using
    End Sub

    <Fact>
    Public Sub StopFreesTheListenerAndBrokerPorts()
        Dim Servicio As Service1 = NuevoServicio()
        Llamar(Servicio, "Timer1_Tick", Nothing, EventArgs.Empty)
        MQTT.Iniciar(Servicio)
        Assert.True(MQTT.Conectado)
        Llamar(Servicio, "StopServer")
        Assert.False(MQTT.Conectado)
        Dim Udp As New UdpClient(21099)
        Udp.Close()
        Dim Tcp As New TcpListener(IPAddress.Any, 18830)
        Tcp.Start()
        Tcp.Stop()
    End Sub
End Class
