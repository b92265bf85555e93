' Stand-in for the maker's account web service, an account and licence server that can't be had
' here: it serves SOAP 1.1 over HTTP and answers UpdateUserIp alone, always refusing with
' UpdateUserIpResult 0, and prints the mail, key and mac that it receives.
' Usage: mono AccountService.exe [prefix, default http://localhost:8731/]
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Xml

Public Class AccountStandIn
    Public Event Recibida(Texto As String)
    Private ReadOnly Listener As New HttpListener

    Public Sub New(Prefijo As String)
        Listener.Prefixes.Add(Prefijo)
        Listener.Start()
        Dim Hilo As New Thread(AddressOf Atender) With {.IsBackground = True}
        Hilo.Start()
    End Sub

    Public Sub Cerrar()
        Listener.Close()
    End Sub

    Private Sub Atender()
        Try
            While True
                Dim Contexto As HttpListenerContext = Listener.GetContext()
                Dim Doc As New XmlDocument
                Doc.Load(Contexto.Request.InputStream)
                Dim Peticion As XmlElement = Doc.GetElementsByTagName("UpdateUserIp", "http://service.example/").OfType(Of XmlElement).FirstOrDefault()
                If Peticion Is Nothing Then
                    Contexto.Response.StatusCode = 500
                    Contexto.Response.Close()
                    Continue While
                End If
                RaiseEvent Recibida(String.Join(" ", {"mail", "key", "mac"}.Select(Function(n) n & "=" & Peticion(n, "http://service.example/")?.InnerText)))
                Dim Respuesta As Byte() = Encoding.UTF8.GetBytes("<s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/""><s:Body>" &
                    "<UpdateUserIpResponse xmlns=""http://service.example/""><UpdateUserIpResult>0</UpdateUserIpResult></UpdateUserIpResponse></s:Body></s:Envelope>")
                Contexto.Response.ContentType = "text/xml; charset=utf-8"
                Contexto.Response.OutputStream.Write(Respuesta, 0, Respuesta.Length)
                Contexto.Response.Close()
            End While
        Catch ex As HttpListenerException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Public Shared Sub Main(Args As String())
        Dim Prefijo As String = If(Args.Length > 0, Args(0), "http://localhost:8731/")
        Dim Servicio As New AccountStandIn(Prefijo)
        AddHandler Servicio.Recibida, Sub(Texto) Console.WriteLine("UpdateUserIp " & Texto)
        Console.WriteLine("Account service at " & Prefijo)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Class
