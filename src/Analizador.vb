' Holds one meter's latest readings and its load-shedding settings. It raises start and end events
' when active power crosses a hysteresis band around PotMax. The constructor loads the limit, the
' hysteresis percentage, a string of shedding flags and the meter type from a per-number config
' file. The polling loop in ComAnalizador then writes readings into the public fields and assigns
' POWER, whose setter runs the threshold check on that polling thread.
Imports System.IO

Public Class Analizador
    Public Number As Integer = 1
    Public Event Deslatre_Start(ByRef an As Analizador)
    Public Event Deslatre_End(ByRef an As Analizador)
    Public PotMax As Integer = 5000
    Public Histeresis As Integer = 10
    ''' <summary>
    ''' One flag per character of the third config line, in order. A "1" character gives True and
    ''' any other character gives False.
    ''' </summary>
    Public Delastrados As New List(Of Boolean)
    Public Deslastre As Boolean = False
    Public Tipo As TipoAnalizador = TipoAnalizador.SDM120

    Public VOLTAGE As Single
    Public CURRENT As Single
    Public POW As Single
    Public VOLTAMPS As Single
    Public PFACTOR As Single
    Public FREQUENCY As Single
    Public ENERGY As Single
    Public INDUCTIVA As Single
    Public CAPACITIVA As Single
    Public COSENO As Single


    ''' <summary>
    ''' Per-phase values, indices 0 to 2. The polling loop fills these only for CIRCUITOR_MINI
    ''' meters.
    ''' </summary>
    Public VOLT(2) As Single
    Public AMP(2) As Single
    Public PActiva(2) As Single
    Public PReactiva(2) As Single
    Public PF(2) As Single

    Public Enum TipoAnalizador As Byte
        SDM120
        CIRCUITOR_MINI
    End Enum
    ''' <summary>
    ''' Worked example: with PotMax 5000 and Histeresis 10, aux is 500. Shedding starts above 5500
    ''' and ends below 4500, and values in between leave Deslastre unchanged. Each event is raised
    ''' before the flag changes, so handlers still see the previous Deslastre value.
    ''' </summary>
    Public Property POWER As Single
        Get
            Return POW
        End Get
        Set(value As Single)
            POW = value
            Dim aux As Integer = CInt(PotMax * Histeresis / 100)
            If POW > aux + PotMax Then
                If Not Deslastre Then
                    RaiseEvent Deslatre_Start(Me)
                    Deslastre = True
                End If
            ElseIf POW < PotMax - aux Then
                If Deslastre Then
                    RaiseEvent Deslatre_End(Me)
                    Deslastre = False
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' The config lines are read in a fixed order: limit, hysteresis percent, flag string, then
    ''' type byte (0 for SDM120, 1 for CIRCUITOR_MINI). If the file is absent, the defaults stay. If
    ''' an exception occurs, fields already read keep their new values and the shared ComunicaionOK
    ''' flag is cleared.
    ''' </summary>
    Public Sub New(Optional Number As Integer = 1)
        Me.Number = Number
        Dim sr As StreamReader = Nothing
        Try
            Dim Ruta As String = "C:\Users\Public\Documents\log\Ana" & Number.ToString & ".cfg"
            If My.Computer.FileSystem.FileExists(Ruta) Then
                sr = New StreamReader(Ruta)
                PotMax = sr.ReadLine
                Histeresis = sr.ReadLine
                Dim DelastradosProv As String = sr.ReadLine
                If Not IsNothing(DelastradosProv) Then
                    ' Example: "101" adds True, False, True.
                    For i As Integer = 0 To DelastradosProv.Length - 1
                        If CStr(DelastradosProv(i)) = "1" Then
                            Delastrados.Add(True)
                        Else
                            Delastrados.Add(False)
                        End If
                    Next
                End If
                Dim Tipoposible As String = sr.ReadLine
                If Not IsNothing(Tipoposible) Then
                    Tipo = CByte(Tipoposible)
                End If
                sr.Close()
            End If
        Catch ex As Exception
            If Not IsNothing(sr) Then sr.Close()
            ComunicaionOK = False
        End Try
    End Sub

    Public ReadOnly Property Monofasico As Boolean
        Get
            Return Tipo = TipoAnalizador.SDM120
        End Get
    End Property
End Class
