' Stand-in for Visual Basic's GetObject and for WMI, which need COM and Windows: GetObject makes the
' program's class whose ProgId is the moniker's name, as Mono's CreateObject does, and the WMI
' stand-in answers Win32_Processor with this machine's processors, read from /proc/cpuinfo: on x86 their
' CPUID signature, on Arm their MIDR register (implementer, variant, architecture, part and revision).

Module GetObjectStandIn
    Public Function GetObject(PathName As String) As Object
        Return CreateObject(PathName.Split(":"c)(0))
    End Function
End Module

<System.Runtime.InteropServices.ProgId("winmgmts")>
Public Class WmiStandIn
    Public Class Win32_Processor
        Public ProcessorId As String
    End Class

    ''' <summary>
    ''' One item per processor, its ProcessorId the CPUID signature built from family, model and stepping,
    ''' or on Arm the MIDR value packed from implementer, variant, architecture, part and revision.
    ''' </summary>
    Public Function ExecQuery(Query As String) As List(Of Win32_Processor)
        Dim Items As New List(Of Win32_Processor)
        Dim Campos As New Dictionary(Of String, Long)
        For Each Linea As String In IO.File.ReadAllLines("/proc/cpuinfo").Concat({""})
            Dim Partes As String() = Linea.Replace("0x", "&H").Split(":"c)
            If Partes.Length = 2 AndAlso IsNumeric(Partes(1)) Then Campos(Partes(0).Trim) = CLng(Partes(1))
            If Linea = "" AndAlso Campos.ContainsKey("processor") Then
                Dim Firma As Long
                If Campos.ContainsKey("CPU implementer") Then
                    Firma = (Campos("CPU implementer") << 24) Or (Campos("CPU variant") << 20) Or (Campos("CPU architecture") << 16) Or (Campos("CPU part") << 4) Or Campos("CPU revision")
                Else
                    Dim Familia As Integer = Campos("cpu family"), Modelo As Integer = Campos("model")
                    Firma = Campos("stepping") Or ((Modelo And &HF) << 4) Or (Math.Min(Familia, 15) << 8) Or ((Modelo >> 4) << 16) Or (Math.Max(Familia - 15, 0) << 20)
                End If
                Items.Add(New Win32_Processor With {.ProcessorId = Firma.ToString("X16")})
                Campos.Clear()
            End If
        Next
        Return Items
    End Function
End Class
