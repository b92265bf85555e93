Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' AES over UTF-8 text, with key and IV derived from the key text; the result is Base64.
''' </summary>
Public Class ClsEncriptar
    ''' <summary>
    ''' Each call builds a new Aes from Key alone, so the same text and key always give the same
    ''' Base64 string, because the IV depends only on the key.
    ''' </summary>
    Public Shared Function Encrypt(Texto As String, Key As String) As String
        Using Cifrado As Aes = Crear(Key), Enc = Cifrado.CreateEncryptor()
            Dim Datos As Byte() = Encoding.UTF8.GetBytes(Texto)
            Return Convert.ToBase64String(Enc.TransformFinalBlock(Datos, 0, Datos.Length))
        End Using
    End Function

    ''' <summary>
    ''' This reverses Encrypt only with the same Key. Text that is not Base64 throws
    ''' FormatException, and a wrong key usually makes TransformFinalBlock throw on bad padding.
    ''' </summary>
    Public Shared Function Decrypt(Texto As String, Key As String) As String
        Using Cifrado As Aes = Crear(Key), Dec = Cifrado.CreateDecryptor()
            Dim Datos As Byte() = Convert.FromBase64String(Texto)
            Return Encoding.UTF8.GetString(Dec.TransformFinalBlock(Datos, 0, Datos.Length))
        End Using
    End Function

    Private Shared Function Crear(Key As String) As Aes
        Dim Cifrado As Aes = Aes.Create()
        Dim Clave As Byte() = Encoding.UTF8.GetBytes(Key)
        ' SHA-256 yields 32 bytes, which makes an AES-256 key, and MD5 yields 16, exactly the AES
        ' block size the IV needs.
        Cifrado.Key = SHA256.Create().ComputeHash(Clave)
        Cifrado.IV = MD5.Create().ComputeHash(Clave)
        Return Cifrado
    End Function
End Class
