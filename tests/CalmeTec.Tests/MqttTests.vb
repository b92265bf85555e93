' Exercises the MQTT gateway end to end by publishing with the mosquitto_pub client on port 18830
' and checking which text command each test central receives. Midway the gateway is restarted, and
' at the end a published sensor reading is checked in the generated history.
Imports Xunit

Public Class MqttTests
    Private Shared Sub Publicar(Topic As String, Valor As String, Optional Credenciales As String = "-u casa -P clave")
        Dim Cliente As Process = Process.Start(New ProcessStartInfo("mosquitto_pub", Credenciales & " -p 18830 -q 1 -t " & Topic & " -m " & Valor) With {.UseShellExecute = False})
        Cliente.WaitForExit()
        ' An empty credential string expects the broker to refuse the publish with a nonzero exit
        ' code; any other string expects success.
        Assert.Equal(Credenciales <> "", Cliente.ExitCode = 0)
    End Sub

    <Fact>
    Public Sub GatewayRunsTopicsAsCommands()
        Using Salon As New CentralPrueba("127.0.0.2", "abc"), Garaje As New CentralPrueba("127.0.0.3", "-")
            Dim Servicio As Service1 = NuevoServicio()
            MQTT.Iniciar(Servicio)
            Try
                ' This anonymous publish is expected to be refused, so Salon's next message must
                ' come from the "7" publish.
                Publicar("casa/luz", "9", "")
                Publicar("casa/luz", "7")
                Assert.Equal("SVAL 1 8", Salon.Espera())
                Publicar("casa/temperatura", "215")
                Assert.Equal("WCOW 1 1 216", Salon.Espera())
                Publicar("casa/noche", "1")
                Assert.Equal("SSCE 1", Salon.Espera())
                Publicar("casa/riego", "1")
                Assert.Equal("DOCOMAN 1", Salon.Espera())
                Publicar("casa/persianas", "1")
                Assert.Equal("COMANDO 1", Salon.Espera())
                Publicar("voz/garaje", "on")
                Assert.Equal("COMANDO 5", Garaje.Espera())
                ' Stopping and starting again checks that topic routing still works after a
                ' restart.
                MQTT.Cerrar()
                MQTT.Iniciar(Servicio)
                Publicar("voz/garaje", "on")
                Assert.Equal("COMANDO 5", Garaje.Espera())
                Publicar("sensor/exterior", "23")
                Assert.True(Servicio.CreaHistorico())
                Assert.Equal("23", UltimoHistorico(Fecha()).Elements("Central").Single(Function(c) c.@IP = "255.255.255.1").Element("Sensor").@Value)
            Finally
                ' Runs even when an assertion fails, so the gateway is stopped before the centrals
                ' are disposed.
                MQTT.Cerrar()
            End Try
        End Using
    End Sub
End Class
