' Polls a chain of Modbus RTU meters over one serial port on a background thread and stores their
' values in Analizador objects. Inicio keeps the service reference and calls IniCOM, which
' configures and opens the port from a config file and starts BucleCom. BucleCom creates one
' Analizador per slave address, forwards their shedding events to the service, then cycles through
' the slaves. Each Read builds a CRC-protected request; RecepcionDatos collects and validates the
' reply in the shared TramaEntrada, and Read strips its header and CRC. ComunicaionOK is the
' shared run flag that StopCom clears.
Imports System.IO
Imports System.IO.Ports
Imports System.Threading

Module ComAnalizador
    Public WithEvents Puerto As New System.IO.Ports.SerialPort
    Public ComunicaionOK As Boolean
    Public SlaveNumber As Integer = 0
    Dim BucleComunicacion As Thread
    ''' <summary>
    ''' Reply buffer shared between RecepcionDatos, which fills it, and Read, which trims it. Only
    ''' the polling thread touches it.
    ''' </summary>
    Dim TramaEntrada As List(Of Byte)
    ''' <summary>
    ''' Rebuilt each time BucleCom starts. The index is the slave address minus one.
    ''' </summary>
    Public Analizadores As New List(Of Analizador)
    Dim PrincipalCode As Service1
    Private Const Ruta As String = "C:\Users\Public\Documents\log\ConfigConModBus.cfg"
    '--------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------
    Public Sub Inicio(ser As Service1)
        PrincipalCode = ser
        IniCOM()
    End Sub
    ''' <summary>
    ''' Config lines in order: slave count, port name, baud rate, parity name, data bits, stop bits
    ''' ("Ninguno", "1" or "2"). No thread starts if the count is not positive or the port name is
    ''' not present on the machine. An unrecognized parity or stop-bits text leaves the port's
    ''' current setting.
    ''' </summary>
    Public Sub IniCOM()
        Dim sr As StreamReader = Nothing
        Try
            If IO.File.Exists(Ruta) Then
                sr = New StreamReader(Ruta)
                SlaveNumber = sr.ReadLine
                If SlaveNumber > 0 Then
                    Dim ComPort As String = sr.ReadLine
                    If SerialPort.GetPortNames.Contains(ComPort) Then
                        Puerto.PortName = ComPort
                        Puerto.BaudRate = sr.ReadLine
                        Select Case sr.ReadLine
                            Case "Even" : Puerto.Parity = Ports.Parity.Even
                            Case "Mark" : Puerto.Parity = Ports.Parity.Mark
                            Case "None" : Puerto.Parity = Ports.Parity.None
                            Case "Odd" : Puerto.Parity = Ports.Parity.Odd
                            Case "Space" : Puerto.Parity = Ports.Parity.Space
                        End Select
                        Puerto.DataBits = sr.ReadLine
                        Select Case sr.ReadLine
                            Case "Ninguno" : Puerto.StopBits = Ports.StopBits.None
                            Case "1" : Puerto.StopBits = Ports.StopBits.One
                            Case "2" : Puerto.StopBits = Ports.StopBits.Two
                        End Select
                        Puerto.ReadTimeout = 1000
                        Puerto.Open()
                        BucleComunicacion = New Thread(AddressOf BucleCom)
                        BucleComunicacion.Start()
                    Else : ComunicaionOK = False
                    End If
                Else : ComunicaionOK = False
                End If
                sr.Close()
            End If
        Catch ex As Exception
            ComunicaionOK = False
            Puerto.Close()
            If Not IsNothing(sr) Then sr.Close()
            ComunicaionOK = False
        End Try
    End Sub
    Public Sub StopCom()
        ' Aborting the thread first stops polling before the port it uses is closed.
        If Not IsNothing(BucleComunicacion) Then BucleComunicacion.Abort()
        ComunicaionOK = False
        If Not IsNothing(Puerto) AndAlso Puerto.IsOpen Then
            Puerto.Close()
        End If
    End Sub
    ''' <summary>
    ''' Forwards to the service, so Inicio must have set PrincipalCode before any event fires.
    ''' </summary>
    Private Sub Deslatre_Inicio(ByRef an As Analizador)
        PrincipalCode.InicioDeslastre(an)
    End Sub
    Private Sub Deslatre_Fin(ByRef an As Analizador)
        PrincipalCode.FinDeslastre(an)
    End Sub
    ''' <summary>
    ''' ComunicaionOK is set True first because Read and Write return immediately while it is False.
    ''' Nes is the 1-based slave address used in each request.
    ''' </summary>
    Private Sub BucleCom()
        ComunicaionOK = True
        Dim Nes As Byte = 1
        Analizadores.Clear()
        For z As Integer = 1 To SlaveNumber
            Dim an As New Analizador(z)
            Analizadores.Add(an)
            AddHandler an.Deslatre_Start, AddressOf Deslatre_Inicio
            AddHandler an.Deslatre_End, AddressOf Deslatre_Fin
        Next
        While ComunicaionOK
            Select Case Analizadores(Nes - 1).Tipo
                Case Analizador.TipoAnalizador.SDM120
                    ' SDM120 quantities use function 4 with two registers each, so a good reply is
                    ' 4 bytes holding one float. Starting addresses are 0, 6, 12, 18, 30 and 70.
                    ' The Length = 4 check rejects Read's 101-byte failure array, so a failed read
                    ' keeps the previous value.
                    Dim Data As Byte() = Read(Nes, 4, 0, 2)
                    If Data.Length = 4 Then
                        Analizadores(Nes - 1).VOLTAGE = ConvertDatasToSingle(Data)
                    End If
                    ' Pauses total 5 seconds per SDM120 cycle: five of 500 ms and a final 2500 ms.
                    Thread.Sleep(500)

                    Data = Read(Nes, 4, 6, 2)
                    If Data.Length = 4 Then
                        Analizadores(Nes - 1).CURRENT = ConvertDatasToSingle(Data)
                    End If
                    Thread.Sleep(500)

                    Data = Read(Nes, 4, 12, 2)
                    If Data.Length = 4 Then
                        ' Assigned through the POWER property so the shedding check runs on every
                        ' new reading.
                        Analizadores(Nes - 1).POWER = ConvertDatasToSingle(Data)
                    End If
                    Thread.Sleep(500)

                    Data = Read(Nes, 4, 18, 2)
                    If Data.Length = 4 Then
                        Analizadores(Nes - 1).VOLTAMPS = ConvertDatasToSingle(Data)
                    End If
                    Thread.Sleep(500)

                    Data = Read(Nes, 4, 30, 2)
                    If Data.Length = 4 Then
                        Analizadores(Nes - 1).PFACTOR = ConvertDatasToSingle(Data)
                    End If
                    Thread.Sleep(500)

                    Data = Read(Nes, 4, 70, 2)
                    If Data.Length = 4 Then
                        Analizadores(Nes - 1).FREQUENCY = ConvertDatasToSingle(Data)
                    End If
                    Thread.Sleep(2500)
                Case Analizador.TipoAnalizador.CIRCUITOR_MINI
                    ' Function 3 from address 30 for 12 registers returns 24 bytes: six 32-bit
                    ' integers, most significant byte first. They are scaled in turn: cosine and
                    ' PF divided by 100, frequency by 10. For example, a raw 500 gives 50.0 Hz.
                    Dim Data As Byte() = Read(Nes, 3, 30, 12)
                    If Data.Length = 24 Then
                        Analizadores(Nes - 1).POWER = ConvertDatasToInt(Data(0), Data(1), Data(2), Data(3))
                        Analizadores(Nes - 1).INDUCTIVA = ConvertDatasToInt(Data(4), Data(5), Data(6), Data(7))
                        Analizadores(Nes - 1).CAPACITIVA = ConvertDatasToInt(Data(8), Data(9), Data(10), Data(11))
                        Analizadores(Nes - 1).COSENO = ConvertDatasToInt(Data(12), Data(13), Data(14), Data(15)) / 100
                        Analizadores(Nes - 1).PFACTOR = ConvertDatasToInt(Data(16), Data(17), Data(18), Data(19)) / 100
                        Analizadores(Nes - 1).FREQUENCY = ConvertDatasToInt(Data(20), Data(21), Data(22), Data(23)) / 10
                    End If
                    Thread.Sleep(100)
                    ' Phase i is read from address i*10 as 10 registers (20 bytes). Phase 2, for
                    ' example, starts at 20. Voltage is divided by 10, current by 1000, and PF by
                    ' 100.
                    For i As Integer = 0 To 2
                        Data = Read(Nes, 3, i * 10, 10)
                        If Data.Length = 20 Then
                            Analizadores(Nes - 1).VOLT(i) = ConvertDatasToInt(Data(0), Data(1), Data(2), Data(3)) / 10
                            Analizadores(Nes - 1).AMP(i) = ConvertDatasToInt(Data(4), Data(5), Data(6), Data(7)) / 1000
                            Analizadores(Nes - 1).PActiva(i) = ConvertDatasToInt(Data(8), Data(9), Data(10), Data(11))
                            Analizadores(Nes - 1).PReactiva(i) = ConvertDatasToInt(Data(12), Data(13), Data(14), Data(15))
                            Analizadores(Nes - 1).PF(i) = ConvertDatasToInt(Data(16), Data(17), Data(18), Data(19)) / 100
                        End If
                        Thread.Sleep(100)
                    Next
                    ' Totals are computed even if phase reads failed, using whatever the arrays
                    ' already hold (initially zero).
                    Analizadores(Nes - 1).CURRENT = Analizadores(Nes - 1).AMP(0) + Analizadores(Nes - 1).AMP(1) + Analizadores(Nes - 1).AMP(2)
                    Analizadores(Nes - 1).VOLTAGE = (Analizadores(Nes - 1).VOLT(0) + Analizadores(Nes - 1).VOLT(1) + Analizadores(Nes - 1).VOLT(2)) / 3
                    ' Apparent power is total current times mean voltage. For example, 10 A on
                    ' each phase at 230 V gives 30 × 230 = 6900.
                    Analizadores(Nes - 1).VOLTAMPS = Analizadores(Nes - 1).CURRENT * Analizadores(Nes - 1).VOLTAGE
            End Select
            ' Round robin: after the last slave, polling wraps back to address 1.
            Nes += 1
            If Nes > Analizadores.Count Then Nes = 1
        End While
    End Sub
    ''' <summary>
    ''' Polls every 100 ms and resets the counter whenever bytes arrive, so about 2.5 s with no new
    ''' bytes gives up. Bytes accumulate across polls. Once more than 6 are held, it checks the CRC
    ''' of everything but the last two against those two. A mismatch just keeps waiting, so a frame
    ''' that arrives in pieces can still validate later.
    ''' </summary>
    Private Function RecepcionDatos() As Boolean
        Dim bCont As Boolean
        Dim iTimeOut As Integer
        Try
            TramaEntrada = New List(Of Byte)
            'Leemos la respuesta
            While Not bCont
                Thread.Sleep(100)
                iTimeOut += 1
                If iTimeOut > 25 Then ' Si no hay respuesta en 2,5 segundos consideramos que hay error en la comunicación, mirar timeout de la gateway
                    Thread.Sleep(100)
                    Puerto.DiscardInBuffer()
                    Return False
                Else
                    If Puerto.BytesToRead > 0 Then 'Si habido respuesta
                        iTimeOut = 0
                        Do While Puerto.BytesToRead > 0
                            TramaEntrada.Add(Puerto.ReadByte)
                        Loop
                        If TramaEntrada.Count > 6 Then
                            'Comprobamos la integridad de los datos usando el CRC
                            Dim Auxcrc As String = Hex(CRC(TramaEntrada.ToArray, TramaEntrada.Count - 2)).Trim.PadLeft(4, "0")
                            ' The last byte is written first because Modbus sends the CRC low byte
                            ' first. This makes the string match the high-then-low hex from Hex.
                            Dim TramaCRC As String = Hex(TramaEntrada(TramaEntrada.Count - 1)).PadLeft(2, "0") & Hex(TramaEntrada(TramaEntrada.Count - 2)).PadLeft(2, "0")
                            If Auxcrc = TramaCRC Then 'Si los valores de crc coinciden, hemos recibido la respuesta correcta
                                Return True
                            End If
                        End If
                    End If
                End If
            End While
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds a multi-register write: address, function, start high/low, register count high/low,
    ''' byte count, then each value high/low and the CRC. It tries up to 3 sends until a valid reply
    ''' arrives. More than 127 values makes the byte count overflow Byte, which the Catch turns into
    ''' False.
    ''' </summary>
    Private Function Write(NEsclavo As Byte, Funcion As Byte, DireccionIni As Integer, Valores As Integer()) As Boolean
        Dim bCont As Boolean
        Dim Contador As Integer
        Try
            If Not ComunicaionOK Then Return False
            Dim Trama As New List(Of Byte)
            Dim Auxbytes(1) As Byte
            Trama.Add(NEsclavo)
            Trama.Add(Funcion)
            Auxbytes = ExtraerByte(DireccionIni)
            Trama.Add(Auxbytes(1))
            Trama.Add(Auxbytes(0))
            Auxbytes = ExtraerByte(Valores.Count)
            Trama.Add(Auxbytes(1))
            Trama.Add(Auxbytes(0))
            Trama.Add(Valores.Count * 2)
            For z As Integer = 0 To Valores.Count - 1
                Auxbytes = ExtraerByte(Valores(z))
                Trama.Add(Auxbytes(1))
                Trama.Add(Auxbytes(0))
            Next
            Dim CRCProv As String = Hex(CRC(Trama.ToArray, Trama.Count)).Trim.PadLeft(4, "0") ' Calculamos el CRC del comando
            ' Characters 2 and 3 of the padded hex are the low byte, which is sent first. For
            ' example, CRC 1A2B appends 2B then 1A. The "&H" string converts implicitly to a Byte.
            Trama.Add("&H" & CRCProv(2) & CRCProv(3)) 'Introducimos los bytes Lo y Hi del CRC en la trama a enviar
            Trama.Add("&H" & CRCProv(0) & CRCProv(1))
            While Not bCont And Contador < 3
                Puerto.Write(Trama.ToArray, 0, Trama.Count)
                bCont = RecepcionDatos()
                Contador += 1
            End While
            Return bCont
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Single-value form: a 6-byte header plus the CRC makes the fixed 8-byte send.
    ''' </summary>
    Private Function Write(NEsclavo As Byte, Funcion As Byte, DireccionIni As Integer, Valor As Integer) As Boolean
        Dim bCont As Boolean
        Dim Contador As Integer
        Try
            If Not ComunicaionOK Then Return False
            Dim Trama As New List(Of Byte)
            Dim Auxbytes(1) As Byte
            Trama.Add(NEsclavo)
            Trama.Add(Funcion)
            Auxbytes = ExtraerByte(DireccionIni)
            Trama.Add(Auxbytes(1))
            Trama.Add(Auxbytes(0))
            Auxbytes = ExtraerByte(Valor)
            Trama.Add(Auxbytes(1))
            Trama.Add(Auxbytes(0))
            Dim CRCProv As String = Hex(CRC(Trama.ToArray, 6)).Trim.PadLeft(4, "0") ' Calculamos el CRC del comando
            Trama.Add("&H" & CRCProv(2) & CRCProv(3)) 'Introducimos los bytes Lo y Hi del CRC en la trama a enviar
            Trama.Add("&H" & CRCProv(0) & CRCProv(1))
            While Not bCont And Contador < 3
                Puerto.Write(Trama.ToArray, 0, 8)
                bCont = RecepcionDatos()
                Contador += 1
            End While
            Return bCont
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' It tries up to 4 sends. On success it returns only the data bytes; a 2-register read gives a
    ''' 9-byte reply and 4 data bytes. On failure, exception or a cleared run flag, it returns a
    ''' 101-byte zero array that callers detect by length.
    ''' </summary>
    Private Function Read(NEsclavo As Byte, Funcion As Byte, DireccionIni As Integer, NumeroDatos As Integer) As Byte()
        Dim bCont As Boolean
        Dim Contador As Integer = 0
        Try
            If Not ComunicaionOK Then
                Dim arrayClaro(100) As Byte
                Return arrayClaro
            End If
            Dim Auxbytes(1) As Byte
            Dim Trama(7) As Byte
            Dim RDatos(NumeroDatos - 1) As Integer
            Trama(0) = NEsclavo
            Trama(1) = Funcion
            Auxbytes = ExtraerByte(DireccionIni)
            Trama(2) = Auxbytes(1)
            Trama(3) = Auxbytes(0)
            Auxbytes = ExtraerByte(NumeroDatos)
            Trama(4) = Auxbytes(1)
            Trama(5) = Auxbytes(0)
            Dim CRCProv As String = Hex(CRC(Trama, 6)).Trim.PadLeft(4, "0")
            Trama(6) = "&H" & CRCProv(2) & CRCProv(3)
            Trama(7) = "&H" & CRCProv(0) & CRCProv(1)
            While Not bCont And Contador < 4
                Puerto.Write(Trama, 0, 8)
                bCont = RecepcionDatos()
                Contador += 1
            End While
            If bCont Then
                ' Removes the slave address, function code and byte-count bytes.
                TramaEntrada.RemoveRange(0, 3) 'Eliminamos 3 primeros bytes
                TramaEntrada.RemoveRange(TramaEntrada.Count - 2, 2) 'Eliminamos últimos 2 bytes de CRC
                Return TramaEntrada.ToArray
            Else
                Dim arrayClaro(100) As Byte
                Return arrayClaro
            End If
        Catch ex As Exception
            Dim arrayClaro(100) As Byte
            Return arrayClaro
        End Try
    End Function
    ''' <summary>
    ''' b1 is the most significant byte. The order is reversed for BitConverter on a little-endian
    ''' machine. For example, 0,0,1,244 gives 500.
    ''' </summary>
    Private Function ConvertDatasToInt(b1 As Byte, b2 As Byte, b3 As Byte, b4 As Byte) As Integer
        Return (BitConverter.ToInt32(New Byte() {b4, b3, b2, b1}, 0))
    End Function
    ''' <summary>
    ''' Only b2 is padded; leading zeros of the high byte do not change the value. For example, 01
    ''' and 05 give "&amp;H105", which is 261.
    ''' </summary>
    Private Function ConvertDatasToInt(b1 As Byte, b2 As Byte) As Integer
        Return CInt("&H" & Hex(b1) & Hex(b2).PadLeft(2, "0"))
    End Function
    Private Function ConvertDatasToSingle(byte1 As Byte, byte2 As Byte, byte3 As Byte, byte4 As Byte) As Single
        Return ConvertDatasToSingle(New Byte() {byte1, byte2, byte3, byte4})
    End Function
    ''' <summary>
    ''' The hex round trip gives back the same four bytes, with data(0) most significant. They are
    ''' reversed into little-endian order for ToSingle. Any exception, such as fewer than 4 bytes,
    ''' yields 0.
    ''' </summary>
    Private Function ConvertDatasToSingle(data() As Byte) As Single
        Try
            Dim str As String = Hex(data(0)).PadLeft(2, "0") & Hex(data(1)).PadLeft(2, "0") & Hex(data(2)).PadLeft(2, "0") & Hex(data(3)).PadLeft(2, "0") 'Generamos la cadena y hacemos el padleft para si"0
            Dim Cont1 As Integer = 0
            Dim Cont2 As Integer = 0
            Dim array2(3) As Byte
            For Cont1 = 0 To str.Length - 1 Step 2
                array2(Cont2) = Byte.Parse(str(Cont1) & str(Cont1 + 1), System.Globalization.NumberStyles.HexNumber)
                Cont2 += 1
            Next
            Array.Reverse(array2)
            Return BitConverter.ToSingle(array2, 0)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Bytes(1) is the high byte and Bytes(0) the low byte. For example, 300 gives "12C", padded to
    ''' "012C", so the bytes are 01 and 2C.
    ''' </summary>
    Private Function ExtraerByte(valor As Integer) As Byte()
        Dim Bytes(1) As Byte
        Dim Dato As String = Hex(valor)
        Dato = Dato.Trim.PadLeft(4, "0")
        Bytes(1) = "&H" & Dato(0) & Dato(1)
        Bytes(0) = "&H" & Dato(2) & Dato(3)
        Return Bytes
    End Function
    ''' <summary>
    ''' Modbus CRC-16: it starts at FFFF and shifts right eight times per byte, applying A001
    ''' whenever the dropped bit was 1.
    ''' </summary>
    Private Function CRC16(ByVal MB_aray() As Byte, ByVal mNum As Integer) As Long
        Dim tnum As Long = 0
        Dim crcValor As UInt32 = 65535
        Dim salt As Integer = 0
        For tnum = 0 To mNum - 1
            crcValor = crcValor Xor MB_aray(tnum)
            For salt = 0 To 7
                If (crcValor And &H1) Then
                    crcValor = (crcValor >> 1) Xor &HA001
                Else
                    crcValor = (crcValor >> 1)
                End If
            Next
        Next
        CRC16 = crcValor And 65535
    End Function
    Private Function CRC(buf() As Byte, lbuf As Integer) As Integer
        Dim crcValor As Integer = &HFFFF
        Dim i As Integer
        Dim j As Integer
        For i = 0 To lbuf - 1
            crcValor = crcValor Xor buf(i)
            For j = 0 To 7
                Dim flag As Integer = (crcValor And &H1)
                ' Clearing bit 0 before dividing keeps the division exact, so this acts as a
                ' one-bit right shift within 16 bits.
                crcValor = ((crcValor And &HFFFE) / 2) And &H7FFF
                If flag > 0 Then crcValor = crcValor Xor &HA001
            Next j
        Next i
        CRC = crcValor
    End Function
End Module
