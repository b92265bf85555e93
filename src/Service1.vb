Imports FirebaseAdmin
Imports System.IO
Imports System.Net.Sockets
Imports System.Timers
Imports System.Net
Imports System.Threading
Imports System.Text


''' <summary>
''' Windows service that keeps a list of controllers (Central objects), listens for their UDP frames
''' on ServerPort, and sends them commands, weather data and relayed packets from short-lived
''' ClsUdpSend sockets. Two timers drive it: one recovers the listener, the other runs the periodic
''' history, weather and account updates. Centrales and IpDir are parallel lists, so the position of
''' an IP in IpDir is the index of its Central, and every lookup by sender IP relies on that.
''' </summary>
Public Class Service1
    ''' <summary>
    ''' Folder of the running assembly; the library copy and the Firebase service-account file are
    ''' taken from here.
    ''' </summary>
    Dim InstallFolder As String = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
    ''' <summary>
    ''' Root folder of the daily XML history files written by CreaHistorico and
    ''' CreaHistoricoAnalizadores.
    ''' </summary>
    Private Const Ruta As String = "C:\inetpub\wwwroot\historicos\"
    Public Const RutaKey As String = "C:\Users\Public\Documents\"
    ''' <summary>
    ''' Shared key for ClsEncriptar, used both to read the licence file and to write dt.dte.
    ''' </summary>
    Private Const Key = "YOUR_ENCRYPTION_KEY"
    ''' <summary>
    ''' Filled from the licence file by Licencia and sent to the web service by ActualizarIp, so
    ''' Licencia must run first.
    ''' </summary>
    Dim Mail, Pass As String
    Dim Ip As String = ""
    ''' <summary>
    ''' Port where GetUdp starts its next search; it is kept within 21000 to 21096 at the start of
    ''' each search.
    ''' </summary>
    Dim ComPort As Integer = 21000
    ''' <summary>
    ''' Fixed port of the listening socket opened by Timer1_Tick.
    ''' </summary>
    Const ServerPort As Integer = 21099
    ''' <summary>
    ''' True while ReceiveMessages loops; Timer1_Tick opens a new listener only when it is False.
    ''' </summary>
    Private Conectado As Boolean = False
    ''' <summary>
    ''' Starts as yesterday, so the first TimServer tick with a qualifying account writes dt.dte.
    ''' </summary>
    Private LastDate As Date = Date.Today.AddDays(-1)
    ''' <summary>
    ''' 200 matches no hour of the day, so the first TimServer tick always fetches and sends
    ''' weather.
    ''' </summary>
    Private LastHour As Integer = 200
    ''' <summary>
    ''' Controllers in configuration order; cargarXml fills it and every sender indexes into it.
    ''' </summary>
    Public Centrales As New List(Of Central)
    ''' <summary>
    ''' IP of each controller, held at the same position as that controller in Centrales.
    ''' </summary>
    Public IpDir As New List(Of String)
    Private Paquetes As New List(Of ClsUdpSend)
    Private EnviandoAlar As Boolean = False


    Private Timer1 As Timers.Timer
    Private TimServer As Timers.Timer


    Public receivingUdpClient As UdpClient
    ''' <summary>
    ''' Receive overwrites this with each sender's address, and ReceiveMessages reads it right after
    ''' the call returns.
    ''' </summary>
    Public RemoteIpEndPoint As New IPEndPoint(IPAddress.Any, ServerPort)
    Public ThreadReceive As Thread
    ''' <summary>
    ''' Value placed at byte 5 of every packet relayed to other controllers; it is never changed
    ''' here.
    ''' </summary>
    Dim LstPack As Byte = 1
    ''' <summary>
    ''' Account type returned by the web service; it stays -1 until ActualizarIp succeeds, and
    ''' dt.dte is only written once it exceeds 10.
    ''' </summary>
    Dim TipoCuenta As Integer = -1
    ''' <summary>
    ''' Comma-separated processor IDs read from WMI, sent with the credentials on each IP update.
    ''' </summary>
    Dim cpu_ids As String = ""


    ''' <summary>
    ''' SOAP client for the account service called by ActualizarIp.
    ''' </summary>
    Dim Service As New ServiceWeb.IpGetSoapClient

    ''' <summary>
    ''' Creates the event-log source on first run and creates both timers with their handlers; the
    ''' intervals are set and the timers started only in OnStart.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.AutoLog = False
        If Not System.Diagnostics.EventLog.SourceExists("GaldaRo") Then
            System.Diagnostics.EventLog.CreateEventSource("GaldaRo", "Log")
        End If
        EventLog1.Source = "GaldaRo"
        EventLog1.Log = "Log"

        Timer1 = New Timers.Timer()
        TimServer = New Timers.Timer()
        AddHandler TimServer.Elapsed, AddressOf TimServer_Tick
        AddHandler Timer1.Elapsed, AddressOf Timer1_Tick


    End Sub



    ''' <summary>
    ''' Startup runs in order: licence check, library refresh, weather config, then cargarXml fills
    ''' Centrales before SalvarCentrales copies them to the database and rebuilds IpDir. The
    ''' listener opens on Timer1's first tick, five seconds after start.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        EventLog1.WriteEntry("Servicio Iniciado")
        Dim server As String = "."

        Dim searcher As Object = _
       GetObject("winmgmts:{impersonationLevel=impersonate}!\\" & server & "\root\cimv2").ExecQuery("Select * from Win32_Processor")

        ' With two processors "A" and "B" the loop builds ", A, B", and the Substring below drops
        ' the leading separator to leave "A, B".
        For Each oItem As Object In searcher
            cpu_ids = cpu_ids & ", " & oItem.ProcessorId
        Next
        If cpu_ids.Length > 0 Then
            cpu_ids = cpu_ids.Substring(2)
        End If


        ' Without a valid licence the process ends at once with End, before any timer or listener
        ' starts.
        If Not Licencia() Then
            EventLog1.WriteEntry("Producto Caducado")
            End
        End If
        EventLog1.WriteEntry("Licencia Correcta")
        Dim DllInst As New FileInfo("C:\inetpub\wwwroot\bin\GaldaRoLib.dll")
        ' Replaces the web application's copy of the library with the one beside the service, but
        ' only when the installed copy was last written before a fixed cut-off date. A failed copy
        ' is logged and startup continues.
        If DllInst.Exists Then
            If DllInst.LastWriteTime < New Date(2018, 12, 28) Then
                Try
                    File.Copy(InstallFolder & "\GaldaRoLib.dll", "C:\inetpub\wwwroot\bin\GaldaRoLib.dll", True)
                Catch ex As Exception
                    EventLog1.WriteEntry("Fallo actualizando libreria...")
                End Try

            End If
        End If
        Dim di As New IO.DirectoryInfo("C:\Users\Public\Documents\log")
        If Not di.Exists Then di.Create()
        ' Only the first line of the config file is read; it becomes the weather source for Meteo.
        If File.Exists("C:\Users\Public\Documents\log\AppData.cfg") Then
            Dim SR As New StreamReader("C:\Users\Public\Documents\log\AppData.cfg")
            Meteo.FileMeteo = SR.ReadLine
            SR.Close()

        End If


        cargarXml()
        SalvarCentrales()
        AndroidDvLoad()
        ComAnalizador.Inicio(Me)
        ActualizarIp()
        MQTT.Iniciar(Me)


        ' Timer1 retries the listener every 5 s until one opens; TimServer runs the minute-based
        ' schedule.
        Timer1.Interval = 5000
        Timer1.Start()

        TimServer.Interval = 60000
        TimServer.Start()
    End Sub

    ''' <summary>
    ''' Teardown runs on its own thread, so OnStop returns without waiting for the 4-second pause in
    ''' StopServer.
    ''' </summary>
    Protected Overrides Sub OnStop()
        EventLog1.WriteEntry("Service stoped")
        Dim MyThread As New Thread(AddressOf StopServer)
        MyThread.Start()

    End Sub

    Private Sub StopServer()
        ' The timers stop and Conectado is cleared before the socket closes. As a result, the
        ' exception that ends ReceiveMessages' blocking Receive does not restart Timer1.
        If MQTT.Conectado Then MQTT.Cerrar()
        Timer1.Stop()
        TimServer.Stop()
        ComAnalizador.ComunicaionOK = False
        Conectado = False
        If Not IsNothing(ThreadReceive) Then ThreadReceive.Abort()
        Thread.Sleep(4000)
        ComAnalizador.StopCom()
        If Not IsNothing(receivingUdpClient) Then
            receivingUdpClient.Close()
        End If
    End Sub

    ''' <summary>
    ''' Reads three encrypted lines (mail, password, check value) from the key file. It accepts them
    ''' only when the check equals the last four characters of the password, then the last four of
    ''' the mail, then the rest of the password, then the rest of the mail. Example: password
    ''' "pass1234" and mail "userABCD" need the check "1234ABCDpassuser".
    ''' </summary>
    Private Function Licencia() As Boolean
        Try
            Dim OK As String
            Dim File As New FileInfo("C:\Users\Public\Documents\cav.key")
            ' A missing key file returns False without logging; a mismatched one is deleted, so
            ' the next start fails too.
            If File.Exists Then
                Dim sr As New StreamReader("C:\Users\Public\Documents\cav.key")
                Using (sr)
                    Mail = ClsEncriptar.Decrypt(sr.ReadLine, Key)
                    Pass = ClsEncriptar.Decrypt(sr.ReadLine, Key)
                    OK = ClsEncriptar.Decrypt(sr.ReadLine, Key)
                    sr.Close()
                End Using

                ' A mail or password shorter than four characters gives Left a negative length,
                ' which throws, and the Catch turns that into False.
                If OK <> Microsoft.VisualBasic.Right(Pass, 4) & Microsoft.VisualBasic.Right(Mail, 4) & Microsoft.VisualBasic.Left(Pass, Pass.Length - 4) & Microsoft.VisualBasic.Left(Mail, Mail.Length - 4) Then
                    File.Delete()
                    EventLog1.WriteEntry("Error Archivo Licencia")
                    Return False
                End If

                Return True

            Else
                Return False
            End If
        Catch ex As Exception
            EventLog1.WriteEntry("Error Licencia")
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Each call makes a new ClsUdpSend bound from ComPort upward, and ComPort then moves one past
    ''' the port actually used, so consecutive sends take rising ports. Example: if the socket ends
    ''' on 21096, ComPort becomes 21097 and the next call restarts at 21000, keeping every search
    ''' start below ServerPort.
    ''' </summary>
    Private Function GetUdp(ByVal OnlyWrite As Boolean) As ClsUdpSend
        Dim Udp As New ClsUdpSend
        If ComPort > 21096 Then ComPort = 21000
        ComPort = Udp.Iniciar(OnlyWrite, ComPort)
        ComPort = Udp.Port + 1
        Return Udp
    End Function

    ''' <summary>
    ''' Empty handler attached to the packets relayed to other controllers in ReceiveMessages.
    ''' </summary>
    Public Sub UserPacketCompleted(ByRef Udp As ClsUdpSend)

    End Sub


    ''' <summary>
    ''' Runs on ThreadReceive and blocks on Receive until a datagram arrives. Frames are acted on
    ''' only when the sender's IP is in IpDir, and each reply goes out from a fresh send socket
    ''' rather than the listener.
    ''' </summary>
    Public Sub ReceiveMessages()
        Conectado = True  'while receivingUdpClient is listening
        While Conectado
            Try
                Dim receiveBytes As Byte() = receivingUdpClient.Receive(RemoteIpEndPoint)
                If receiveBytes.Length > 0 Then
                    Dim Ip As String = RemoteIpEndPoint.Address.ToString()
                    Dim recivedData As String = Encoding.UTF8.GetString(receiveBytes)
                    ' Byte 6 carries the 1-based alarm index, hence the length check; the
                    ' acknowledgement echoes that byte back to the sender.
                    If recivedData.StartsWith("ALARMA") Then
                        If IpDir.Contains(Ip) AndAlso receiveBytes.Length > 6 Then
                            Dim udp As ClsUdpSend
                            Dim Mycen As Central = Centrales.Item(IpDir.IndexOf(Ip))
                            Dim byte5(5) As Byte
                            byte5(0) = &H41 'AlmOk   
                            byte5(1) = &H6C
                            byte5(2) = &H6D
                            byte5(3) = &H4F
                            byte5(4) = &H6B
                            byte5(5) = receiveBytes(6) 'Alarma Index
                            byte5 = Mycen.CompletarTrama(byte5)


                            udp = GetUdp(True)
                            udp.SendTrama(Mycen, byte5)
                            Dim Nombre As String = "Alarma no identificada"

                            ' An index of 0, or one beyond the configured alarms, leaves the
                            ' default name; byte 6 = 3, for example, reads Alarmas(2). Only alarms
                            ' with a nonzero Sonido are pushed through Firebase, but every alarm
                            ' is logged.
                            If receiveBytes(6) > 0 AndAlso Mycen.Alarmas.Count > receiveBytes(6) - 1 Then
                                Nombre = Mycen.Alarmas(receiveBytes(6) - 1).Nombre
                                If Mycen.Alarmas(receiveBytes(6) - 1).Sonido > 0 Then
                                    ComFirebase.EnvioAlarmas(Nombre, Mycen.Alarmas(receiveBytes(6) - 1).Sonido)
                                End If
                            End If
                            Txt_AlmAdd(Nombre & " -> " & Mycen.Name)

                        End If


                    ElseIf recivedData.StartsWith("TESCOM") Then ' Apdop Control 401x
                        ' Connectivity test: the controller gets a fixed five-byte acknowledgement
                        ' and nothing else happens.
                        If IpDir.Contains(Ip) Then
                            Dim udp As ClsUdpSend
                            Dim Mycen As Central = Centrales.Item(IpDir.IndexOf(Ip))
                            Dim byte5(4) As Byte
                            byte5(0) = &H43 'COMOK   
                            byte5(1) = &H4F
                            byte5(2) = &H4D
                            byte5(3) = &H4F
                            byte5(4) = &H4B
                            byte5 = Mycen.CompletarTrama(byte5)

                            udp = GetUdp(True)
                            udp.SendTrama(Mycen, byte5)
                        End If
                    ElseIf recivedData.EndsWith("PK") Then
                        ' These frames need at least 13 bytes: byte 11 is echoed in the reply and
                        ' byte 12 decides whether the packet is relayed.
                        If IpDir.Contains(Ip) AndAlso receiveBytes.Length > 12 Then
                            Dim Mycen As Central = Centrales.Item(IpDir.IndexOf(Ip))
                            Dim byte15(15) As Byte
                            byte15(0) = &H55 'UsePa   
                            byte15(1) = &H73
                            byte15(2) = &H65
                            byte15(3) = &H50
                            byte15(4) = &H61
                            byte15(5) = receiveBytes(11)
                            byte15 = Mycen.CompletarTrama(byte15)


                            Dim udp As ClsUdpSend = GetUdp(True)
                            udp.SendTrama(Mycen, byte15)

                            ' When byte 12 is 0xFF, the first ten received bytes are copied into
                            ' bytes 6 to 15 of a packet sent to every other controller.
                            ' IpDir.Item(I) identifies Centrales.Item(I) only because the two
                            ' lists are parallel.
                            If &HFF = receiveBytes(12) Then

                                For I As Integer = 0 To Centrales.Count - 1
                                    If IpDir.Item(I) <> Ip Then
                                        Dim MyOtherCent As Central = Centrales.Item(I)
                                        Dim byte16(16) As Byte
                                        byte16(0) = &H55 'USEPA
                                        byte16(1) = &H53
                                        byte16(2) = &H45
                                        byte16(3) = &H50
                                        byte16(4) = &H41
                                        byte16(5) = LstPack
                                        For K As Integer = 0 To 9
                                            byte16(6 + K) = receiveBytes(K)
                                        Next

                                        byte16 = MyOtherCent.CompletarTrama(byte16)

                                        Dim OtherUdp As ClsUdpSend = GetUdp(False)
                                        AddHandler OtherUdp.UserPacketCompleted, AddressOf UserPacketCompleted
                                        OtherUdp.SendTrama(MyOtherCent, byte16)
                                    End If
                                Next
                            End If

                        End If
                    End If

                End If

            Catch ex As Exception
                ' Any failure, including the socket close in StopServer, closes the socket and
                ' ends the loop. Timer1 is restarted only if the loop was still meant to run, so
                ' it reopens the listener within 5 s.
                EventLog1.WriteEntry("Error ReceiveMessages")
                EventLog1.WriteEntry(ex.Message)

                receivingUdpClient.Close()
                If Conectado Then Timer1.Start()
                Conectado = False
            End Try
        End While
    End Sub


    ''' <summary>
    ''' Fires every 5 s while Timer1 runs: it binds ServerPort, starts a new receive thread, then
    ''' stops itself. If binding throws, the timer keeps running and the next tick tries again.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs)

        Try
            If Not Conectado Then

                receivingUdpClient = New UdpClient(ServerPort)
                ThreadReceive = New Thread(AddressOf ReceiveMessages)
                ThreadReceive.Start()

                Timer1.Stop()


            End If
        Catch ex As Exception
            EventLog1.WriteEntry("Error Timer1_Tick")
            EventLog1.WriteEntry(ex.Message)
            EventLog1.WriteEntry("Error apertura puerto de escucha")
        End Try


    End Sub


    ''' <summary>
    ''' Converts Meteo's text values into bytes and sends one 15-byte frame to every controller.
    ''' Fields that do not parse stay 0, except wind direction, which falls back to 1.
    ''' </summary>
    Public Sub SendMeteo()
        Dim Fuerza As Byte
        Dim OcasoMinuto, OcasoHora, OrtoHora, OrtoMinuto As Byte
        ' Sunrise and sunset are read as two leading hour characters and two trailing minute
        ' characters, so "07:45" gives hour 7 and minute 45.
        Dim Sstring As String = Left(Meteo.orto, 2)
        If IsNumeric(Sstring) Then
            OrtoHora = CByte(Sstring)
        End If
        Sstring = Microsoft.VisualBasic.Right(Meteo.orto, 2)
        If IsNumeric(Sstring) Then
            OrtoMinuto = CByte(Sstring)
        End If
        Sstring = Microsoft.VisualBasic.Left(Meteo.ocaso, 2)
        If IsNumeric(Sstring) Then
            OcasoHora = CByte(Sstring)
        End If
        Sstring = Microsoft.VisualBasic.Right(Meteo.ocaso, 2)
        If IsNumeric(Sstring) Then
            OcasoMinuto = CByte(Sstring)
        End If
        Dim Temperatura As SByte

        ' Temperature is a signed byte, so a reading outside -128 to 127 makes CSByte throw and
        ' the method stop before sending anything.
        If IsNumeric(Meteo.temperatura) Then Temperatura = CSByte(Meteo.temperatura)

        Dim humedad As Byte
        If IsNumeric(Meteo.humedad_relativa) Then
            humedad = CByte(Meteo.humedad_relativa)
        End If


        Dim Direccion As Byte
        ' The eight compass points map to 1 to 8 clockwise from north, accepting either the
        ' Spanish or the English letter for west; anything else is sent as north.
        Select Case Meteo.VientoDir
            Case "N" : Direccion = 1
            Case "NE" : Direccion = 2
            Case "E" : Direccion = 3
            Case "SE" : Direccion = 4
            Case "S" : Direccion = 5
            Case "SO", "SW" : Direccion = 6
            Case "O", "W" : Direccion = 7
            Case "NO", "NW" : Direccion = 8
            Case Else : Direccion = 1
        End Select

        ' Speeds above 255 are clamped so that CByte cannot overflow.
        If IsNumeric(Meteo.WindSpeed) Then
            If CType(Meteo.WindSpeed, Double) > 255 Then
                Fuerza = 255
            Else
                Fuerza = CByte(Meteo.WindSpeed)
            End If
        End If

        Dim pluvial As Byte
        ' Rainfall is sent in tenths and clamped: "1.7" becomes 17, while 30 would be 300 and is
        ' sent as 255.
        If IsNumeric(Meteo.precipitacion) Then
            Dim Pluvia As Double = Val(Meteo.precipitacion)
            Pluvia = Pluvia * 10
            If Pluvia > 255 Then Pluvia = 255
            pluvial = CType(Pluvia, Byte)
        End If
        Dim Lluvia_Month As Short
        ' The monthly total is clamped to 255 before being narrowed to one byte.
        If Meteo.PrecipitacionTotal > 255 Then
            Lluvia_Month = 255
        Else
            Lluvia_Month = CType(Meteo.PrecipitacionTotal, Byte)
        End If

        For I = 0 To Centrales.Count - 1
            Dim mycen As Central = Centrales.Item(I)


            Dim byte15(14) As Byte

            byte15(0) = &H4D
            byte15(1) = &H45
            byte15(2) = &H54
            byte15(3) = &H45
            byte15(4) = &H4F
            byte15(5) = OcasoHora
            byte15(6) = OcasoMinuto
            byte15(7) = OrtoHora
            byte15(8) = OrtoMinuto
            byte15(9) = humedad
            byte15(10) = Direccion
            byte15(11) = Fuerza
            byte15(12) = pluvial
            byte15(13) = Lluvia_Month
            ' Masking keeps the two's-complement bits, so -5 is sent as 251.
            byte15(14) = CType(Temperatura And &HFF, Byte)

            ' CompletarTrama turns the payload into that controller's final frame; each controller
            ' gets its own completion and a fresh socket.
            byte15 = mycen.CompletarTrama(byte15)


            Dim udp As ClsUdpSend = GetUdp(False)
            udp.SendTrama(mycen, byte15)

        Next

    End Sub

    ''' <summary>
    ''' Runs every 60 s and keys its work off the wall clock. It fetches and sends weather on each
    ''' hour change and calls ComprobarIp at minute 8. At minutes 0, 15, 30 and 45 it runs the IP
    ''' update plus both history snapshots.
    ''' </summary>
    Private Sub TimServer_Tick(sender As Object, e As EventArgs)
        ' The date file is written only for account types above 10, and at most once per day while
        ' writing succeeds.
        If LastDate.Day <> Date.Today.Day And TipoCuenta > 10 Then
            CreaDateFile()
        End If

        Dim hora As Integer = Date.Now.Hour
        If LastHour <> hora Then
            LastHour = hora
            Meteo.GetMeteo()
            SendMeteo()
        End If
        Dim Minut As Integer = Date.Now.Minute

        If Minut = 8 Then
            ComprobarIp()
        End If
        If Minut = 0 Or Minut = 15 Or Minut = 30 Or Minut = 45 Then
            ActualizarIp()

            ' Each history writer returns False on any failure and is retried up to 10 times, 200
            ' ms apart; only running out of attempts is logged.
            Dim OK As Boolean = False
            Dim IntCont As Integer = 0
            While Not OK And IntCont < 10
                OK = CreaHistorico()

                If Not OK Then

                    IntCont = IntCont + 1
                    Thread.Sleep(200)
                End If
            End While
            If IntCont = 10 Then
                EventLog1.WriteEntry("Error Intentos Historico")
            End If
            OK = False
            IntCont = 0
            While Not OK And IntCont < 10
                OK = CreaHistoricoAnalizadores()

                If Not OK Then
                    IntCont = IntCont + 1
                    Thread.Sleep(200)
                End If
            End While
            If IntCont = 10 Then
                EventLog1.WriteEntry("Error Intentos Historico Analizador")
            End If
        End If

    End Sub



    ''' <summary>
    ''' Writes today's date encrypted with Key. On failure LastDate is set back to yesterday, so the
    ''' next minute's tick tries again.
    ''' </summary>
    Private Sub CreaDateFile()
        Dim Strm As StreamWriter

        Try
            Dim Ordenador As String = ClsEncriptar.Encrypt(Date.Today.ToString, Key)

            Strm = New StreamWriter("C:\Users\Public\Documents\log\dt.dte")
            Using (Strm)
                Strm.WriteLine(Ordenador)
                Strm.Close()
            End Using
            LastDate = Date.Today


        Catch ex As Exception
            EventLog1.WriteEntry("Error Create dt.dte")
            If Not IsNothing(Strm) Then Strm.Close()
            LastDate = Date.Today.AddDays(-1)
        End Try

    End Sub

    ''' <summary>
    ''' Records the current Ip and TipoCuenta, one per line, overwriting the previous file; any
    ''' write error returns False.
    ''' </summary>
    Private Function CreaInfoFile() As Boolean
        Try
            Dim Strm As New StreamWriter("C:\Users\Public\Documents\log\info.dat")
            Using (Strm)
                Strm.WriteLine(Ip)

                Strm.WriteLine(TipoCuenta.ToString)
                Strm.Close()
            End Using
            Return True

        Catch ex As Exception
            EventLog1.WriteEntry("Error Create Info.dat")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Appends one Historico element, stamped with the current time, to today's analyser file, with
    ''' one Analizador child per entry in ComAnalizador.Analizadores. With no analysers it returns
    ''' True at once, so the caller's retry loop ends.
    ''' </summary>
    Public Function CreaHistoricoAnalizadores() As Boolean
        Try
            If ComAnalizador.Analizadores.Count = 0 Then Return True
            Dim xmlDoc As New Xml.XmlDocument
            Dim AddNode As Xml.XmlNode
            ' Slashes in the short date are replaced so the date can form part of a file name.
            Dim FileStr As String = "Analizador" & Replace(Date.Today.ToShortDateString, "/", "-")
            Dim FileName As String = Ruta & FileStr & ".xml"
            Dim InfoFile As New FileInfo(FileName)
            ' A missing file is first created as an empty UTF-16 Historicos root, so Load always
            ' finds a document to extend.
            If Not InfoFile.Exists Then
                Dim Strm As New IO.StreamWriter(FileName, False, System.Text.Encoding.Unicode)
                Dim Text As String = "<?xml version='1.0' encoding='utf-16'?>" & vbCr &
                   "<Historicos>" & vbCr &
                       "</Historicos>"
                Strm.Write(Text)
                Strm.Close()
            End If

            xmlDoc.Load(FileName)
            Dim rootNode As Xml.XmlElement = xmlDoc.DocumentElement
            AddNode = xmlDoc.CreateElement("Historico")
            Dim AttNode As Xml.XmlAttribute = xmlDoc.CreateAttribute("Fecha")
            AttNode.Value = Date.Now.ToString
            AddNode.Attributes.Append(AttNode)

            rootNode.AppendChild(AddNode)
            For I As Integer = 0 To ComAnalizador.Analizadores.Count - 1
                Dim MyAn = ComAnalizador.Analizadores(I)
                Dim Hijo As Xml.XmlNode = xmlDoc.CreateElement("Analizador")
                Dim AttHijo As Xml.XmlAttribute
                AttHijo = xmlDoc.CreateAttribute("Numero")
                AttHijo.Value = I
                Hijo.Attributes.Append(AttHijo)
                AttHijo = xmlDoc.CreateAttribute("Tipo")
                AttHijo.Value = ComAnalizador.Analizadores(I).Tipo
                Hijo.Attributes.Append(AttHijo)
                Dim Atributo As Xml.XmlAttribute
                Atributo = xmlDoc.CreateAttribute("CURRENT")
                Atributo.Value = CStr(MyAn.CURRENT)
                Hijo.Attributes.Append(Atributo)
                Atributo = xmlDoc.CreateAttribute("PFACTOR")
                Atributo.Value = MyAn.PFACTOR
                Hijo.Attributes.Append(Atributo)
                Atributo = xmlDoc.CreateAttribute("FREQUENCY")
                Atributo.Value = MyAn.FREQUENCY
                Hijo.Attributes.Append(Atributo)
                Atributo = xmlDoc.CreateAttribute("POWER")
                Atributo.Value = MyAn.POWER
                Hijo.Attributes.Append(Atributo)
                Atributo = xmlDoc.CreateAttribute("VOLTAGE")
                Atributo.Value = MyAn.VOLTAGE
                Hijo.Attributes.Append(Atributo)
                Atributo = xmlDoc.CreateAttribute("VOLTAMPS")
                Atributo.Value = MyAn.VOLTAMPS
                Hijo.Attributes.Append(Atributo)
                ' Only this analyser type gets the extra totals and the per-phase readings, stored
                ' as attributes suffixed R, S and T for phases 0, 1 and 2.
                If MyAn.Tipo = Analizador.TipoAnalizador.CIRCUITOR_MINI Then

                    Atributo = xmlDoc.CreateAttribute("INDUCTIVA")
                    Atributo.Value = MyAn.INDUCTIVA
                    Hijo.Attributes.Append(Atributo)
                    Atributo = xmlDoc.CreateAttribute("CAPACITIVA")
                    Atributo.Value = MyAn.CAPACITIVA
                    Hijo.Attributes.Append(Atributo)
                    Atributo = xmlDoc.CreateAttribute("COSENO")
                    Atributo.Value = MyAn.COSENO
                    Hijo.Attributes.Append(Atributo)
                    Dim Phase As Char
                    For j As Integer = 0 To 2
                        Select Case j
                            Case 0 : Phase = "R"
                            Case 1 : Phase = "S"
                            Case 2 : Phase = "T"
                        End Select
                        Atributo = xmlDoc.CreateAttribute("VOLT" & "-" & Phase)
                        Atributo.Value = MyAn.VOLT(j)
                        Hijo.Attributes.Append(Atributo)
                        Atributo = xmlDoc.CreateAttribute("AMP" & "-" & Phase)
                        Atributo.Value = MyAn.AMP(j)
                        Hijo.Attributes.Append(Atributo)
                        Atributo = xmlDoc.CreateAttribute("PActiva" & "-" & Phase)
                        Atributo.Value = MyAn.PActiva(j)
                        Hijo.Attributes.Append(Atributo)
                        Atributo = xmlDoc.CreateAttribute("PReactiva" & "-" & Phase)
                        Atributo.Value = MyAn.PReactiva(j)
                        Hijo.Attributes.Append(Atributo)
                        Atributo = xmlDoc.CreateAttribute("PF" & "-" & Phase)
                        Atributo.Value = MyAn.PF(j)
                        Hijo.Attributes.Append(Atributo)
                    Next

                End If


                AddNode.AppendChild(Hijo)
            Next
            ' The whole document is rewritten on every save; any exception above returns False
            ' without saving.
            xmlDoc.Save(FileName)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Sends the fixed five-byte command to each controller whose position in Centrales has a True
    ''' flag in an.Delastrados, and logs those that answer "COMPLETED". The walk stops at the first
    ''' controller beyond the end of the flag list.
    ''' </summary>
    Public Sub FinDeslastre(ByRef an As Analizador)
        Dim C As Integer = 0
        For Each Cent In Centrales

            If C < an.Delastrados.Count Then
                If an.Delastrados(C) Then

                    Dim udp2 As ClsUdpSend
                    Dim byte50(4) As Byte
                    byte50(0) = &H44
                    byte50(1) = &H45
                    byte50(2) = &H53
                    byte50(3) = &H4F
                    byte50(4) = &H46

                    byte50 = Cent.CompletarTrama(byte50)

                    udp2 = GetUdp(False)
                    Dim retByte = udp2.SendRecvTrama(Cent, byte50)

                    Dim Str As String = Encoding.ASCII.GetString(retByte)
                    If Str = "COMPLETED" Then
                        Txt_AlmAdd("Finalizado Delastre -" & Cent.Name)
                    End If
                End If
            Else
                Exit Sub
            End If

            C = C + 1

        Next

    End Sub

    ''' <summary>
    ''' Same walk as FinDeslastre, but with a different final command byte, and it logs starts
    ''' instead of ends.
    ''' </summary>
    Public Sub InicioDeslastre(ByRef An As Analizador)
        Dim C As Integer = 0
        For Each Cent In Centrales

            If C < An.Delastrados.Count Then
                If An.Delastrados(C) Then

                    Dim udp2 As ClsUdpSend
                    Dim byte50(4) As Byte
                    byte50(0) = &H44
                    byte50(1) = &H45
                    byte50(2) = &H53
                    byte50(3) = &H4F
                    byte50(4) = &H4E

                    byte50 = Cent.CompletarTrama(byte50)
                    udp2 = GetUdp(False)
                    Dim retByte = udp2.SendRecvTrama(Cent, byte50)
                    Dim Str As String = Encoding.ASCII.GetString(retByte)
                    If Str = "COMPLETED" Then
                        Txt_AlmAdd("Iniciado Delastre -" & Cent.Name)
                    End If
                End If

            Else
                Exit Sub
            End If

            C = C + 1

        Next

    End Sub


    ''' <summary>
    ''' Polls every controller for its sensor table first and only then opens today's history file,
    ''' so a failed poll returns False before anything is written. One Historico element holds a
    ''' Central per controller and, when present, one more for the MQTT sensors.
    ''' </summary>
    Public Function CreaHistorico() As Boolean
        Try
            Dim xmlDoc As New Xml.XmlDocument
            Dim AddNode As Xml.XmlNode
            Dim FileStr As String = Replace(Date.Today.ToShortDateString, "/", "-")
            Dim FileName As String = Ruta & FileStr & ".xml"
            Dim InfoFile As New FileInfo(FileName)

            Dim CentDict As New Dictionary(Of String, List(Of Short))

            For Each Cent In Centrales

                Dim byte3(3) As Byte

                byte3(0) = &H45 'EESE
                byte3(1) = &H45
                byte3(2) = &H53
                byte3(3) = &H45
                byte3 = Cent.CompletarTrama(byte3)

                Dim udp As ClsUdpSend = GetUdp(False)
                Dim retByte = udp.SendRecvTrama(Cent, byte3)

                Dim Val16table As New List(Of Short)
                Dim J As Integer = 4
                ' The reply payload starts at byte 4 and holds low/high byte pairs; each byte
                ' below 255 is lowered by one and 255 is kept, undoing SetConsigna's +1. Example:
                ' bytes 101 and 2 give 100 Or (1 << 8) = 356, while 255 and 255 give -256 Or 255 =
                ' -1. An odd payload length makes the high-byte read run past the array, and the
                ' method returns False.
                While J < retByte.Length
                    Dim ValL As Short = CShort(retByte(J) And &HFF)
                    If ValL < 255 Then ValL = ValL - 1
                    J = J + 1
                    Dim ValH As Short = CShort(retByte(J) And &HFF)
                    If ValH < 255 Then ValH = ValH - 1
                    ValH = ValH << 8
                    J = J + 1

                    Val16table.Add(CShort(ValH Or ValL))
                End While

                ' Keys are controller IPs, so two controllers sharing an IP make Add throw and the
                ' whole snapshot is skipped.
                CentDict.Add(Cent.Ip, Val16table)
            Next

            If Not InfoFile.Exists Then
                Dim Strm As New IO.StreamWriter(FileName, False, System.Text.Encoding.Unicode)
                Dim Text As String = "<?xml version='1.0' encoding='utf-16'?>" & vbCr &
                   "<Historicos>" & vbCr &
                       "</Historicos>"
                Strm.Write(Text)
                Strm.Close()
            End If


            xmlDoc.Load(FileName)
            Dim rootNode As Xml.XmlElement = xmlDoc.DocumentElement
            AddNode = xmlDoc.CreateElement("Historico")
            Dim AttNode As Xml.XmlAttribute = xmlDoc.CreateAttribute("Fecha")
            AttNode.Value = Date.Now.ToString
            AddNode.Attributes.Append(AttNode)

            rootNode.AppendChild(AddNode)

            For Each decKVP In CentDict
                Dim Hijo As Xml.XmlNode = xmlDoc.CreateElement("Central")

                Dim AttHijo As Xml.XmlAttribute
                AttHijo = xmlDoc.CreateAttribute("IP")
                AttHijo.Value = decKVP.Key
                Hijo.Attributes.Append(AttHijo)
                For I As Integer = 0 To decKVP.Value.Count - 1
                    Dim Nieto As Xml.XmlNode
                    Dim Atributo1 As Xml.XmlAttribute = xmlDoc.CreateAttribute("Index")
                    Dim Atributo2 As Xml.XmlAttribute = xmlDoc.CreateAttribute("Value")
                    Atributo1.Value = I
                    Atributo2.Value = decKVP.Value(I).ToString
                    Nieto = xmlDoc.CreateElement("Sensor")
                    Nieto.Attributes.Append(Atributo1)
                    Nieto.Attributes.Append(Atributo2)
                    Hijo.AppendChild(Nieto)
                Next


                AddNode.AppendChild(Hijo)
            Next
            ' MQTT readings are written as one extra Central element with a fixed IP attribute,
            ' each sensor indexed by its position in SensorValue's enumeration order.
            If Not IsNothing(MQTT.SensorValue) Then
                Dim Hijomqtt As Xml.XmlNode = xmlDoc.CreateElement("Central")
                Dim AttHijo As Xml.XmlAttribute
                AttHijo = xmlDoc.CreateAttribute("IP")
                AttHijo.Value = "255.255.255.1"
                Hijomqtt.Attributes.Append(AttHijo)
                For I As Integer = 0 To MQTT.SensorValue.Count - 1
                    Dim Nieto As Xml.XmlNode
                    Dim Atributo1 As Xml.XmlAttribute = xmlDoc.CreateAttribute("Index")
                    Dim Atributo2 As Xml.XmlAttribute = xmlDoc.CreateAttribute("Value")
                    Atributo1.Value = I
                    Atributo2.Value = MQTT.SensorValue.ElementAt(I).Value.ToString
                    Nieto = xmlDoc.CreateElement("Sensor")
                    Nieto.Attributes.Append(Atributo1)
                    Nieto.Attributes.Append(Atributo2)
                    Hijomqtt.AppendChild(Nieto)
                Next
                AddNode.AppendChild(Hijomqtt)
            End If
            xmlDoc.Save(FileName)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Appends a time-stamped line to a per-day text log; failures are only reported to the event
    ''' log.
    ''' </summary>
    Public Sub Txt_AlmAdd(Val As String)
        Try

            Dim FileStr As String = "C:\Users\Public\Documents\log\log " & Replace(Date.Today.ToShortDateString, "/", "-") & ".txt"
            Dim LogWriter As New StreamWriter(FileStr, True)
            Using (LogWriter)
                LogWriter.WriteLine(Date.Now.ToShortTimeString() + " " + Val)

                LogWriter.Close()

            End Using
        Catch ex As Exception
            EventLog1.WriteEntry("Error  LogFile")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces every row of the database table with the current Centrales, in order. It rebuilds
    ''' IpDir in that same order, so IP positions keep matching Centrales.
    ''' </summary>
    Public Sub SalvarCentrales()
        Try
            IpDir.Clear()
            Dim m_dataset As New Conf
            Dim m_table As New ConfTableAdapters.CentralesTableAdapter
            m_table.Fill(m_dataset.Centrales)

            For i = 0 To m_dataset.Centrales.Rows.Count - 1
                ' Loaded rows are marked deleted rather than removed, so Update issues deletes for
                ' the old rows and inserts for the new ones.
                m_dataset.Centrales.Rows(i).Delete()
            Next

            For Each Cen As Central In Centrales

                IpDir.Add(Cen.Ip)
                Dim row As Conf.CentralesRow = m_dataset.Centrales.NewCentralesRow
                row.Nombre = Cen.Name
                row.Ip = Cen.Ip
                row.Puerto = Cen.Port
                row.Key = Cen.Pass
                row.EnableKey = Cen.ConexionSegura
                row.Grupo = Cen.Grupo
                m_dataset.Centrales.Rows.Add(row)

            Next
            If m_dataset.HasChanges Then

                m_table.Update(m_dataset.Centrales)

            End If

        Catch ex As Exception
            EventLog1.WriteEntry("Error  SalvarCentrales")
            EventLog1.WriteEntry(ex.Message)
            ' A failure restarts Timer1, which opens a listener only if none is running.
            Timer1.Start()
        End Try
    End Sub

    Private Sub Service1_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
    End Sub


    ''' <summary>
    ''' Rebuilds Centrales and IpDir from the installation XML with a forward-only reader. Each
    ''' Central element resets the per-type counters, and later elements attach to the most recent
    ''' controller through CentCont, so document order decides which controller owns them.
    ''' </summary>
    Public Sub cargarXml()
        IpDir.Clear()
        Centrales.Clear()
        Dim InfoFile As New FileInfo("C:\inetpub\wwwroot\App_Data\Inst.xml")
        Dim CentCont As Integer = -1
        Dim Circuitos As Integer = -1
        Dim ConsignaCount As Integer = -1
        Dim ComandoCount As Integer = -1
        Dim ConditionCount As Integer = -1
        Dim EscenaCount As Integer = -1
        Dim FuncionCount As Integer = -1


        If InfoFile.Exists Then
            Using XmlReader As New Xml.XmlTextReader("C:\inetpub\wwwroot\App_Data\Inst.xml")

                While (XmlReader.Read)
                    ' End tags share their element's name but carry no attributes, so the Nothing
                    ' checks below also skip closing tags.
                    Select Case XmlReader.Name
                        Case "Central"
                            Dim Mycen As Central



                            Dim nombre As String = XmlReader.GetAttribute("Nombre")
                            Dim Puerto As String = XmlReader.GetAttribute("Puerto")
                            Dim Key As String = XmlReader.GetAttribute("Key")
                            Dim ConSeg As String = XmlReader.GetAttribute("Seguridad")
                            Dim Ip As String = XmlReader.GetAttribute("IP")

                            ' A Central missing any required attribute is skipped without
                            ' advancing CentCont.
                            If IsNothing(nombre) Or IsNothing(Ip) Or IsNothing(Puerto) Or IsNothing(Key) Or IsNothing(ConSeg) Then Continue While
                            Dim grupo As String = XmlReader.GetAttribute("grupo")

                            If IsNothing(grupo) Then grupo = "1"
                            CentCont = CentCont + 1
                            Circuitos = -1
                            ConsignaCount = -1
                            ConditionCount = -1
                            EscenaCount = -1
                            FuncionCount = -1

                            ' Seguridad must parse as a Boolean and Puerto and grupo as integers;
                            ' otherwise the conversion throws out of cargarXml.
                            Dim SConSeg As Boolean = CType(ConSeg, Boolean)
                            Mycen = New Central(nombre, Ip, CInt(Puerto), Key, SConSeg, CInt(grupo))
                            Mycen.Alarmas.Clear()
                            Centrales.Add(Mycen)
                            IpDir.Add(Mycen.Ip)

                        Case "Circuito"
                            ' The counter advances for every named circuit, even one without a
                            ' topic, so a gateway's index is the circuit's position under its
                            ' controller. A topic already registered keeps its first mapping.
                            If Not IsNothing(XmlReader.GetAttribute("Nombre")) Then
                                Circuitos = Circuitos + 1
                                Dim Topic As String = XmlReader.GetAttribute("topic")
                                If IsNothing(Topic) Then Continue While
                                If MQTT.PasarelaMqtt.ContainsKey(Topic) Then Continue While
                                Dim MyMqtt As New GaldaroMqtt(GaldaroMqtt.tipos.Circuito, CentCont, Circuitos, Topic)
                                MQTT.PasarelaMqtt.Add(Topic, MyMqtt)
                            End If
                        Case "Sensores"
                        Case "Consigna"
                            If Not IsNothing(XmlReader.GetAttribute("Nombre")) Then
                                ConsignaCount = ConsignaCount + 1
                                Dim Topic As String = XmlReader.GetAttribute("topic")
                                If IsNothing(Topic) Then Continue While
                                If MQTT.PasarelaMqtt.ContainsKey(Topic) Then Continue While
                                Dim MyMqtt As New GaldaroMqtt(GaldaroMqtt.tipos.Consigna, CentCont, ConsignaCount, Topic)
                                MQTT.PasarelaMqtt.Add(Topic, MyMqtt)
                            End If

                        ' Alarms are stored in document order, which is the order the 1-based
                        ' index in an incoming alarm frame refers to; Sound, if present, must fit
                        ' in a byte.
                        Case "Alarma"
                            If CentCont < Centrales.Count Then
                                Dim nombre As String = XmlReader.GetAttribute("Nombre")
                                Dim Soundstr As String = XmlReader.GetAttribute("Sound")
                                If Not IsNothing(nombre) Then
                                    Dim AlarmName As New Alarma
                                    AlarmName.Nombre = nombre
                                    If Not IsNothing(Soundstr) Then AlarmName.Sonido = CType(CByte(Soundstr), Alarma.Sounds)
                                    Centrales.Item(CentCont).Alarmas.Add(AlarmName)
                                End If
                            End If
                        Case "Condicionado"
                            If Not IsNothing(XmlReader.GetAttribute("Nombre")) Then
                                ConditionCount = ConditionCount + 1
                                Dim Topic As String = XmlReader.GetAttribute("topic")
                                If IsNothing(Topic) Then Continue While
                                If MQTT.PasarelaMqtt.ContainsKey(Topic) Then Continue While
                                Dim MyMqtt As New GaldaroMqtt(GaldaroMqtt.tipos.Condicionado, CentCont, ConditionCount, Topic)
                                MQTT.PasarelaMqtt.Add(Topic, MyMqtt)
                            End If
                        Case "Escenas"

                            If Not IsNothing(XmlReader.GetAttribute("Nombre")) Then
                                EscenaCount = EscenaCount + 1
                                Dim Topic As String = XmlReader.GetAttribute("topic")
                                If IsNothing(Topic) Then Continue While
                                If MQTT.PasarelaMqtt.ContainsKey(Topic) Then Continue While
                                Dim MyMqtt As New GaldaroMqtt(GaldaroMqtt.tipos.Escena, CentCont, EscenaCount, Topic)
                                MQTT.PasarelaMqtt.Add(Topic, MyMqtt)
                            End If

                        Case "UserFuncions"
                            If Not IsNothing(XmlReader.GetAttribute("Nombre")) Then
                                FuncionCount = FuncionCount + 1
                                Dim Topic As String = XmlReader.GetAttribute("topic")
                                If IsNothing(Topic) Then Continue While
                                If MQTT.PasarelaMqtt.ContainsKey(Topic) Then Continue While
                                Dim MyMqtt As New GaldaroMqtt(GaldaroMqtt.tipos.FuncionEspecial, CentCont, FuncionCount, Topic)
                                MQTT.PasarelaMqtt.Add(Topic, MyMqtt)
                            End If

                        Case "Comandos"
                            If Not IsNothing(XmlReader.GetAttribute("Nombre")) Then
                                ComandoCount = ComandoCount + 1
                                Dim Topic As String = XmlReader.GetAttribute("topic")
                                If IsNothing(Topic) Then Continue While
                                If MQTT.PasarelaMqtt.ContainsKey(Topic) Then Continue While
                                Dim MyMqtt As New GaldaroMqtt(GaldaroMqtt.tipos.Comando, CentCont, ComandoCount, Topic)
                                MQTT.PasarelaMqtt.Add(Topic, MyMqtt)
                            End If
                    End Select
                End While
            End Using


        End If


    End Sub


    ''' <summary>
    ''' Reads at most six lines into ComFirebase.AndroidDv, then initialises Firebase with the
    ''' service-account file next to the service. With no Push.txt, Firebase is never initialised.
    ''' </summary>
    Public Sub AndroidDvLoad()

        Dim FilePush As String = "C:\Users\Public\Documents\log\Push.txt"
        Dim FileClts As New FileInfo(FilePush)

        If FileClts.Exists Then
            Dim tipoCtl As String
            Dim sr As New StreamReader(FilePush)
            Using (sr)
                tipoCtl = sr.ReadLine
                Dim i As Integer
                While Not IsNothing(tipoCtl) And i < 6
                    ComFirebase.AndroidDv.Add(tipoCtl)
                    tipoCtl = sr.ReadLine
                    i = i + 1
                End While
                sr.Close()
            End Using
            ComFirebase.Iniciar(InstallFolder & "\serviceAccountKey.json")

        End If

    End Sub

    Private Function ComprobarIp() As String
        Dim NewIp As String
        Try
            NewIp = "192.168.1.200"
            Return NewIp
        Catch ex As Exception
            Return Ip
        End Try

    End Function

    ''' <summary>
    ''' Reports the credentials and processor IDs to the web service. Any result other than 10
    ''' becomes TipoCuenta and is written to info.dat, with up to three attempts 150 ms apart. A
    ''' result of 10, or a failed call, leaves TipoCuenta unchanged.
    ''' </summary>
    Private Sub ActualizarIp()
        Try

            Dim Val As Integer = Service.UpdateUserIp(Mail, Pass, cpu_ids)
            If Val > 10 Or Val < 10 Then
                TipoCuenta = Val
                Dim OkCreate As Boolean = False
                Dim I As Integer = 0
                While Not OkCreate And I < 3
                    OkCreate = CreaInfoFile()
                    If Not OkCreate Then
                        Thread.Sleep(150)
                    End If
                    I = I + 1
                End While


            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sends a command selection to the controller at position CentralNumber and waits for its
    ''' reply; an out-of-range number does nothing.
    ''' </summary>
    Public Sub SelectComando(CentralNumber As Byte, Index As Byte)
        If Centrales.Count > CentralNumber Then
            Dim Mycent As Central = Centrales.Item(CentralNumber)
            Dim byte3(7) As Byte
            byte3(0) = &H43 'COMANDO
            byte3(1) = &H4F
            byte3(2) = &H4D
            byte3(3) = &H41
            byte3(4) = &H4E
            byte3(5) = &H44
            byte3(6) = &H4F
            ' The index goes out one-based; an Index of 255 would give 256, which does not fit in
            ' the byte.
            byte3(7) = Index + 1
            byte3 = Mycent.CompletarTrama(byte3)

            Dim udp As ClsUdpSend = GetUdp(False)
            Dim retByte = udp.SendRecvTrama(Mycent, byte3)
            Dim Str As String = Encoding.ASCII.GetString(retByte)
            If Str = "COMPLETED" Then
            End If

        End If

    End Sub
    ''' <summary>
    ''' Same exchange as SelectComando under a different header, used for user functions.
    ''' </summary>
    Public Sub SelectUserFunction(CentralNumber As Byte, Index As Byte)
        If Centrales.Count > CentralNumber Then
            Dim Mycent As Central = Centrales.Item(CentralNumber)
            Dim byte3(7) As Byte
            byte3(0) = &H44 'DOCOMAN
            byte3(1) = &H4F
            byte3(2) = &H43
            byte3(3) = &H4F
            byte3(4) = &H4D
            byte3(5) = &H41
            byte3(6) = &H4E
            byte3(7) = Index + 1
            byte3 = Mycent.CompletarTrama(byte3)

            Dim udp As ClsUdpSend = GetUdp(False)
            Dim retByte = udp.SendRecvTrama(Mycent, byte3)
            Dim Str As String = Encoding.ASCII.GetString(retByte)
            If Str = "COMPLETED" Then
            End If

        End If

    End Sub

    ''' <summary>
    ''' Triggers scene Index + 1 on the chosen controller; the reply is read but not acted on.
    ''' </summary>
    Public Sub SelectScene(CentralNumber As Byte, Index As Byte)
        If Centrales.Count > CentralNumber Then
            Dim Mycent As Central = Centrales.Item(CentralNumber)
            Dim byte3(4) As Byte
            byte3(0) = &H53 'SSCEX
            byte3(1) = &H53
            byte3(2) = &H43
            byte3(3) = &H45
            byte3(4) = Index + 1
            byte3 = Mycent.CompletarTrama(byte3)

            Dim udp As ClsUdpSend = GetUdp(False)

            Dim retByte = udp.SendRecvTrama(Mycent, byte3)
            Dim Str As String = Encoding.ASCII.GetString(retByte)
            If Str.StartsWith("EVAL") Then

            End If

        End If

    End Sub

    ''' <summary>
    ''' Both the index and the value go out raised by one, so val 0 is sent as 1.
    ''' </summary>
    Public Sub SetCircuit(val As Byte, CentralNumber As Byte, Index As Byte)
        If Centrales.Count > CentralNumber Then
            Dim Mycent As Central = Centrales.Item(CentralNumber)
            Dim byte3(5) As Byte
            byte3(0) = &H53 'SVALX
            byte3(1) = &H56
            byte3(2) = &H41
            byte3(3) = &H4C
            byte3(4) = Index + 1
            byte3(5) = val + 1
            byte3 = Mycent.CompletarTrama(byte3)

            Dim udp As ClsUdpSend = GetUdp(False)

            Dim retByte = udp.SendRecvTrama(Mycent, byte3)
            Dim Str As String = Encoding.ASCII.GetString(retByte)
            If Str.StartsWith("EVAL") Then

            End If

        End If

    End Sub

    ''' <summary>
    ''' Splits valor into high and low bytes and raises each by one unless it is 255, the inverse of
    ''' CreaHistorico's decoding. Example: 300 (0x012C) is sent as 2 and 45, while -1 masks to 255
    ''' and 255, which CreaHistorico reads back as -1. Bits above the low 16 are dropped by the
    ''' masks.
    ''' </summary>
    Public Sub SetConsigna(valor As Integer, CentralNumber As Byte, Index As Byte)
        If Centrales.Count > CentralNumber Then
            Dim Mycent As Central = Centrales.Item(CentralNumber)
            Dim byte3(6) As Byte
            byte3(0) = &H57 'WCOW
            byte3(1) = &H43
            byte3(2) = &H4F
            byte3(3) = &H57
            byte3(4) = Index + 1
            Dim Val16 As Integer = valor And &HFF00
            Val16 = Val16 >> 8
            byte3(5) = CByte(Val16)
            If byte3(5) < 255 Then byte3(5) = byte3(5) + 1
            byte3(6) = valor And &HFF

            If byte3(6) < 255 Then byte3(6) = byte3(6) + 1

            byte3 = Mycent.CompletarTrama(byte3)

            Dim udp As ClsUdpSend = GetUdp(False)

            Dim retByte = udp.SendRecvTrama(Mycent, byte3)
            Dim Str As String = Encoding.ASCII.GetString(retByte)
            If Str.StartsWith("SEPOI") Then

            End If

        End If

    End Sub

End Class
