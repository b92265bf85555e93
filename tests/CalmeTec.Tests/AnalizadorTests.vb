Imports System.IO
Imports System.Threading
Imports Xunit

Public Class AnalizadorTests
    <Fact>
    Public Sub MetersReadTheirFilesAndShedLoad()
        Using Salon As New CentralPrueba("127.0.0.2", "abc"), Garaje As New CentralPrueba("127.0.0.3", "-")
            Dim Servicio As Service1 = NuevoServicio()
            File.WriteAllLines(Log & "ConfigConModBus.cfg", {"2", "/dev/ttyUSB9", "9600", "None", "8", "1"})
            File.WriteAllLines(Log & "Ana1.cfg", {"5000", "10", "1", "1"})
            File.WriteAllLines(Log & "Ana2.cfg", {"2000", "20", "01", "0"})
            ComAnalizador.Inicio(Servicio)
            Dim Sondeo As New Thread(Sub() Llamar("ComAnalizador", "BucleCom"))
            Sondeo.Start()
            While ComAnalizador.Analizadores.Count < 2
                Thread.Sleep(10)
            End While
            ComAnalizador.ComunicaionOK = False
            Sondeo.Join()
            Dim Medidor As Analizador = ComAnalizador.Analizadores(1)
            Assert.Equal({5000, 2000}, ComAnalizador.Analizadores.Select(Function(a) a.PotMax))
            Assert.Equal(Analizador.TipoAnalizador.CIRCUITOR_MINI, ComAnalizador.Analizadores(0).Tipo)
            Assert.Equal({False, True}, Medidor.Delastrados)
            Medidor.POWER = 2300
            Assert.False(Medidor.Deslastre)
            Medidor.POWER = 2500
            Assert.Equal("DESON", Garaje.Espera())
            EsperaLog("Iniciado Delastre -Garaje")
            Medidor.POWER = 1700
            Assert.True(Medidor.Deslastre)
            Medidor.POWER = 1500
            Assert.Equal("DESOF", Garaje.Espera())
            EsperaLog("Finalizado Delastre -Garaje")
            Assert.True(Servicio.CreaHistoricoAnalizadores())
            Assert.Equal({"0", "1500"}, UltimoHistorico("Analizador" & Fecha()).Elements("Analizador").Select(Function(a) a.@POWER))
        End Using
    End Sub

    <Fact>
    Public Sub ModbusFramesAndRepliesFollowTheRules()
        Assert.Equal(&HCB71, Llamar("ComAnalizador", "CRC", New Byte() {1, 4, 0, 0, 0, 2}, 6))
        Assert.Equal(0, Llamar("ComAnalizador", "CRC", New Byte() {1, 4, 0, 0, 0, 2, &H71, &HCB}, 8))
        Assert.Equal(230.2F, Llamar("ComAnalizador", "ConvertDatasToSingle", New Byte() {&H43, &H66, &H33, &H33}))
        Assert.Equal(300, Llamar("ComAnalizador", "ConvertDatasToInt", CByte(0), CByte(0), CByte(1), CByte(&H2C)))
        Assert.Equal(-2, Llamar("ComAnalizador", "ConvertDatasToInt", CByte(&HFF), CByte(&HFF), CByte(&HFF), CByte(&HFE)))
    End Sub
End Class
