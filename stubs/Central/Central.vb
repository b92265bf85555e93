' Stand-in for a GaldaRo central, a device that can't be had here. It listens on the IP and port
' given on its command line, checks and strips its key, prints each frame it gets, keeps the
' circuit and consigna values it is sent and answers as a central does. A line typed on its input
' ("ALARMA n", "TESCOM" or "PK b0 ... b12") sends that frame to the service's port 21099.
' Usage: mono Central.exe <ip> <port> <key or -> [sensor value ...]
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class CentralStandIn
    Public Event Recibida(Trama As String)
    Public Circuitos As New Dictionary(Of Integer, Integer)
    Public Consignas As New Dictionary(Of Integer, Integer)
    Private ReadOnly Udp As UdpClient
    Private ReadOnly Key As String
    Private ReadOnly Sensores As Short()
    Private ReadOnly Servicio As IPEndPoint
    Private Shared ReadOnly Ordenes As String() = {"COMANDO", "DOCOMAN", "DESON", "DESOF", "SSCE", "SVAL", "WCOW", "EESE", "METEO", "AlmOk", "COMOK", "UsePa", "USEPA"}

    Public Sub New(Ip As String, Port As Integer, Key As String, Sensores As Short(), Optional ServiceHost As String = "127.0.0.1")
        Udp = New UdpClient(New IPEndPoint(IPAddress.Parse(Ip), Port))
        Me.Key = If(Key = "-", "", Key)
        Me.Sensores = Sensores
        Servicio = New IPEndPoint(IPAddress.Parse(ServiceHost), 21099)
        Dim Hilo As New Thread(AddressOf Escuchar) With {.IsBackground = True}
        Hilo.Start()
    End Sub

    Public Sub Cerrar()
        Udp.Close()
    End Sub

    Private Sub Escuchar()
        Try
            While True
                Dim Remoto As New IPEndPoint(IPAddress.Any, 0)
                Dim Trama As Byte() = Udp.Receive(Remoto)
                Dim Clave As Byte() = Encoding.ASCII.GetBytes(Key)
                If Trama.Length < Clave.Length OrElse Not Trama.Skip(Trama.Length - Clave.Length).SequenceEqual(Clave) Then
                    RaiseEvent Recibida("Clave incorrecta: " & Texto(Trama))
                    Continue While
                End If
                Trama = Trama.Take(Trama.Length - Clave.Length).ToArray()
                RaiseEvent Recibida(Texto(Trama))
                Dim Respuesta As Byte() = Responder(Trama)
                If Respuesta IsNot Nothing Then Udp.Send(Respuesta, Respuesta.Length, Remoto)
            End While
        Catch ex As ObjectDisposedException
        Catch ex As SocketException
        End Try
    End Sub

    ''' <summary>
    ''' The command's name, then each following byte as a number.
    ''' </summary>
    Public Shared Function Texto(Trama As Byte()) As String
        Dim Orden As String = If(Ordenes.FirstOrDefault(Function(o) Encoding.ASCII.GetString(Trama).StartsWith(o)), "")
        Return String.Join(" ", {Orden}.Concat(Trama.Skip(Orden.Length).Select(Function(b) b.ToString()))).Trim()
    End Function

    Private Shared Function Menos1(b As Byte) As Integer
        Return If(b < 255, b - 1, 255)
    End Function

    Private Shared Function Mas1(b As Integer) As Byte
        Return CByte(Math.Min(b + 1, 255))
    End Function

    Private Function Responder(Trama As Byte()) As Byte()
        Dim Orden As String = Texto(Trama).Split(" "c)(0)
        Select Case Orden
            Case "DESON", "DESOF", "COMANDO", "DOCOMAN"
                Return Encoding.ASCII.GetBytes("COMPLETED")
            Case "SSCE"
                Return Encoding.ASCII.GetBytes("EVAL").Concat({Trama(4)}).ToArray()
            Case "SVAL"
                Circuitos(Menos1(Trama(4))) = Menos1(Trama(5))
                Return Encoding.ASCII.GetBytes("EVAL").Concat({Trama(4), Trama(5)}).ToArray()
            Case "WCOW"
                Consignas(Menos1(Trama(4))) = Menos1(Trama(5)) * 256 + Menos1(Trama(6))
                Return Encoding.ASCII.GetBytes("SEPOI")
            Case "EESE"
                Return Encoding.ASCII.GetBytes("EESE").Concat(Sensores.SelectMany(Function(v) {Mas1(v And &HFF), Mas1((v >> 8) And &HFF)})).ToArray()
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Sends "ALARMA n", "TESCOM", or "PK" with up to 13 bytes (the user packet, then "PK") to the service.
    ''' </summary>
    Public Sub Enviar(Linea As String)
        Dim Partes As String() = Linea.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim Numeros As Byte() = Partes.Skip(1).Select(Function(p) CByte(p)).ToArray()
        Dim Trama As Byte()
        Select Case Partes(0)
            Case "ALARMA" : Trama = Encoding.ASCII.GetBytes("ALARMA").Concat(Numeros).ToArray()
            Case "TESCOM" : Trama = Encoding.ASCII.GetBytes("TESCOM")
            Case "PK"
                ReDim Preserve Numeros(12)
                Trama = Numeros.Concat(Encoding.ASCII.GetBytes("PK")).ToArray()
            Case Else : Return
        End Select
        Udp.Send(Trama, Trama.Length, Servicio)
    End Sub

    Public Shared Sub Main(Args As String())
        Dim Central As New CentralStandIn(Args(0), CInt(Args(1)), Args(2), Args.Skip(3).Select(Function(a) CShort(a)).ToArray())
        AddHandler Central.Recibida, Sub(Trama) Console.WriteLine(Trama)
        Console.WriteLine("Central " & Args(0) & ":" & Args(1))
        Dim Linea As String = Console.ReadLine()
        While Linea IsNot Nothing
            Central.Enviar(Linea)
            Linea = Console.ReadLine()
        End While
    End Sub
End Class
