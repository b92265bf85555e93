Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports Xunit

Public Class CuentaTests
    Private Shared ReadOnly Key As String = GetType(Service1).GetField("Key", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)

    <Fact>
    Public Sub LicenceRefusesWithoutAFittingKeyFile()
        Dim Servicio As Service1 = NuevoServicio()
        Dim Archivo As String = Service1.RutaKey & "cav.key"
        File.Delete(Archivo)
        Assert.False(Llamar(Servicio, "Licencia"))
        File.WriteAllLines(Archivo, {"ana@example.com", "clave1234", "no encaja"}.Select(Function(l) ClsEncriptar.Encrypt(l, Key)))
        Assert.False(Llamar(Servicio, "Licencia"))
        Assert.False(File.Exists(Archivo))
    End Sub

    <Fact>
    Public Sub AccountUpdateWritesInfoAndDateFiles()
        Dim Cuenta As New AccountStandIn("http://localhost:8731/")
        Dim Recibido As String = Nothing
        AddHandler Cuenta.Recibida, Sub(Texto) Recibido = Texto
        Try
            Dim Servicio As Service1 = NuevoServicio()
            Poner(Servicio, "Mail", "ana@example.com")
            Poner(Servicio, "Pass", "clave1234")
            Poner(Servicio, "cpu_ids", "0000000000A00F11")
            Llamar(Servicio, "ActualizarIp")
            Assert.Equal("mail=ana@example.com key=clave1234 mac=0000000000A00F11", Recibido)
            Assert.Equal({"", "0"}, File.ReadAllLines(Log & "info.dat"))
            Llamar(Servicio, "CreaDateFile")
            Assert.Equal(Date.Today.ToString, ClsEncriptar.Decrypt(File.ReadAllLines(Log & "dt.dte")(0), Key))
        Finally
            Cuenta.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub DatabaseHoldsTheCurrentCentrales()
        Dim Servicio As Service1 = NuevoServicio()
        Servicio.SalvarCentrales()
        Servicio = NuevoServicio(Inst.Replace("Garaje", "Taller"))
        Servicio.SalvarCentrales()
        Dim Datos As New Conf
        Call New ConfTableAdapters.CentralesTableAdapter().Fill(Datos.Centrales)
        Assert.Equal({"Salon 127.0.0.2 20000 abc True 1", "Taller 127.0.0.3 20000 xyz False 2"},
                     Datos.Centrales.Rows.Cast(Of Conf.CentralesRow).Select(Function(r) String.Join(" ", r.Nombre, r.Ip, r.Puerto, r.Key, r.EnableKey, r.Grupo)))
    End Sub

    <Fact>
    Public Sub AlarmPushAsksFirebaseForAToken()
        Dim Rsa As New RSACryptoServiceProvider(2048)
        Dim P As RSAParameters = Rsa.ExportParameters(True)
        Dim Pkcs1 As Byte() = Der(&H30, {New Byte() {0}, P.Modulus, P.Exponent, P.D, P.P, P.Q, P.DP, P.DQ, P.InverseQ}.SelectMany(AddressOf Entero).ToArray())
        Dim Pkcs8 As Byte() = Der(&H30, Entero({0}).Concat(Der(&H30, {6, 9, &H2A, &H86, &H48, &H86, &HF7, &HD, 1, 1, 1, 5, 0})).Concat(Der(4, Pkcs1)).ToArray())
        File.WriteAllText(Path.GetDirectoryName(GetType(Service1).Assembly.Location) & "\serviceAccountKey.json",
            "{""type"":""service_account"",""project_id"":""calmetec"",""private_key_id"":""1"",""client_id"":""1"",""client_email"":""push@calmetec.iam.gserviceaccount.com""," &
            """private_key"":""-----BEGIN PRIVATE KEY-----\n" & Convert.ToBase64String(Pkcs8) & "\n-----END PRIVATE KEY-----\n"",""token_uri"":""http://127.0.0.1:8732/token""}")
        File.WriteAllLines(Log & "Push.txt", {"dispositivo1", "dispositivo2"})
        Dim Firebase As New HttpListener
        Firebase.Prefixes.Add("http://127.0.0.1:8732/")
        Firebase.Start()
        Using Salon As New CentralPrueba("127.0.0.2", "abc")
            Dim Servicio As Service1 = NuevoServicio()
            ComFirebase.AndroidDv.Clear()
            Servicio.AndroidDvLoad()
            Llamar(Servicio, "Timer1_Tick", Nothing, EventArgs.Empty)
            Try
                Salon.Central.Enviar("ALARMA 2")
                Dim Pedido = Firebase.GetContextAsync()
                Assert.True(Pedido.Wait(20000), "No token request")
                Dim Cuerpo As String = New StreamReader(Pedido.Result.Request.InputStream).ReadToEnd()
                Dim Jwt As String() = Cuerpo.Split("&"c).Single(Function(Parte) Parte.StartsWith("assertion=")).Substring(10).Split("."c)
                Dim Firma As Byte() = Convert.FromBase64String(Jwt(2).Replace("-"c, "+"c).Replace("_"c, "/"c).PadRight(((Jwt(2).Length + 3) \ 4) * 4, "="c))
                Assert.True(Rsa.VerifyData(Encoding.ASCII.GetBytes(Jwt(0) & "." & Jwt(1)), "SHA256", Firma))
                EsperaLog("Agua -> Salon")
            Finally
                Poner(Servicio, "Conectado", False)
                Servicio.receivingUdpClient.Close()
                Firebase.Close()
            End Try
        End Using
    End Sub

    Private Shared Function Der(Etiqueta As Byte, Contenido As Byte()) As Byte()
        Dim Largo As Byte() = If(Contenido.Length < 128, {CByte(Contenido.Length)}, {CByte(&H82), CByte(Contenido.Length >> 8), CByte(Contenido.Length And &HFF)})
        Return {Etiqueta}.Concat(Largo).Concat(Contenido).ToArray()
    End Function

    Private Shared Function Entero(Valor As Byte()) As Byte()
        Return Der(2, If(Valor(0) >= 128, {CByte(0)}.Concat(Valor).ToArray(), Valor))
    End Function

    <Fact>
    Public Sub InstallerRegistersGaldaRoService()
        Dim Instalador As New ProjectInstaller
        Assert.Equal("GaldaRoService", Instalador.ServiceInstaller1.ServiceName)
        Assert.Equal(ServiceProcess.ServiceStartMode.Automatic, Instalador.ServiceInstaller1.StartType)
        Assert.Equal(ServiceProcess.ServiceAccount.LocalSystem, Instalador.ServiceProcessInstaller1.Account)
    End Sub
End Class
