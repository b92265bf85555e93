Imports System.Text

''' <summary>
''' One home-automation controller of the installation, as Inst.xml describes it.
''' </summary>
Public Class Central
    Public Name As String
    Public Ip As String
    Public Port As Integer
    Public Pass As String
    Public ConexionSegura As Boolean
    Public Grupo As Integer
    Public Alarmas As New List(Of Alarma)

    Public Sub New(nombre As String, ip As String, port As Integer, key As String, seguridad As Boolean, grupo As Integer)
        Name = nombre
        Me.Ip = ip
        Me.Port = port
        Pass = key
        ConexionSegura = seguridad
        Me.Grupo = grupo
    End Sub

    ''' <summary>
    ''' With a secure connection the central's key follows the frame.
    ''' </summary>
    Public Function CompletarTrama(Trama As Byte()) As Byte()
        If Not ConexionSegura Then Return Trama
        Return Trama.Concat(Encoding.ASCII.GetBytes(Pass)).ToArray
    End Function
End Class
