''' <summary>
''' An alarm of a central. Sonido is the Android notification sound pushed with it; Ninguno pushes nothing.
''' </summary>
Public Class Alarma
    Public Nombre As String
    Public Sonido As Sounds = Sounds.Ninguno

    Public Enum Sounds As Byte
        Ninguno = 0
        [default] = 1
    End Enum
End Class
