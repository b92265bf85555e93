Imports System.Xml

''' <summary>
''' The hourly forecast of AEMET's municipal XML, read at FileMeteo (a path or a URL).
''' </summary>
Module Meteo
    Public FileMeteo As String
    Public orto, ocaso, temperatura, humedad_relativa, VientoDir, WindSpeed, precipitacion As String
    ''' <summary>
    ''' The month's rain: each hour's precipitation as GetMeteo reads it, from 0 when the month changes.
    ''' </summary>
    Public PrecipitacionTotal As Double
    Private Mes As Integer = Date.Today.Month

    Public Sub GetMeteo()
        Try
            Dim Doc As New XmlDocument
            Doc.Load(FileMeteo)
            Dim Dia As XmlElement = Doc.SelectSingleNode("//dia[@fecha='" & Date.Today.ToString("yyyy-MM-dd") & "']")
            Dim Periodo As String = "[@periodo='" & Date.Now.ToString("HH") & "']"
            Dim Viento As XmlNode = Dia.SelectSingleNode("viento" & Periodo)
            Dim Lluvia As String = Dia.SelectSingleNode("precipitacion" & Periodo).InnerText
            Dim Grados As String = Dia.SelectSingleNode("temperatura" & Periodo).InnerText
            Dim Humedad As String = Dia.SelectSingleNode("humedad_relativa" & Periodo).InnerText
            Dim Direccion As String = Viento.SelectSingleNode("direccion").InnerText
            Dim Velocidad As String = Viento.SelectSingleNode("velocidad").InnerText
            ' Every value is read before any is set, so a forecast missing one leaves them all as they were.
            temperatura = Grados
            humedad_relativa = Humedad
            VientoDir = Direccion
            WindSpeed = Velocidad
            orto = Dia.GetAttribute("orto")
            ocaso = Dia.GetAttribute("ocaso")
            precipitacion = Lluvia
            If Mes <> Date.Today.Month Then
                Mes = Date.Today.Month
                PrecipitacionTotal = 0
            End If
            If IsNumeric(Lluvia) Then PrecipitacionTotal = PrecipitacionTotal + Val(Lluvia)
        Catch ex As Exception
        End Try
    End Sub
End Module
