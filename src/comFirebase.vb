' Pushes alarm notifications through Firebase Cloud Messaging to every Android device token in
' AndroidDv. Iniciar creates the default Firebase app from a credential file and remembers the
' path. EnvioAlarmas rebuilds the app from that path when no default instance exists, then hands
' the text and sound to SendPush. SendPush's constructor starts a background thread that sends one
' high-priority message per token, pausing 100 ms between tokens.
Imports FirebaseAdmin
Imports FirebaseAdmin.Messaging
Module ComFirebase
    ''' <summary>
    ''' Registration tokens of the target devices; each alarm is sent to every entry.
    ''' </summary>
    Public AndroidDv As New List(Of String)
    Public AlarToSend As New List(Of KeyValuePair(Of Alarma.Sounds, String))

    Private EnviandoAlar As Boolean
    Private RutaFile As String
    Public Sub Iniciar(ruta As String)
        Dim credential = Google.Apis.Auth.OAuth2.GoogleCredential.FromFile(ruta)
        FirebaseApp.Create(New AppOptions() With {
        .Credential = credential
         })
        ' Kept so EnvioAlarmas can recreate the app later, so Iniciar must run first.
        RutaFile = ruta
    End Sub

    Public Sub EnvioAlarmas(txt As String, snd As Alarma.Sounds)
        If IsNothing(FirebaseApp.DefaultInstance) Then
            Dim credential = Google.Apis.Auth.OAuth2.GoogleCredential.FromFile(RutaFile)
            FirebaseApp.Create(New AppOptions() With {
            .Credential = credential
             })
        End If
        ' The constructor itself starts the sending thread, so this call returns at once.
        Dim HiloSnd As New SendPush(txt, snd)

    End Sub

    Public Class SendPush
        Private Texto As String
        Private Sonido As Alarma.Sounds

        Public Sub New(txt As String, snd As Alarma.Sounds)
            Texto = txt
            Sonido = snd
            Dim HiloSnd As New Threading.Thread(AddressOf EnvioAlarmas)
            HiloSnd.Start()
        End Sub

        Private Sub EnvioAlarmas()
            For Each DV As String In AndroidDv
                sendAl(DV, Texto, Sonido)
                System.Threading.Thread.Sleep(100)
            Next
        End Sub

        ''' <summary>
        ''' Being Async Sub, the loop does not await it, so sends can overlap; any exception is
        ''' caught and discarded.
        ''' </summary>
        Private Async Sub sendAl(dv As String, al As String, sound As Alarma.Sounds)

            Try
                Dim message = New FirebaseAdmin.Messaging.Message()
                Dim payload As Dictionary(Of String, String) = New Dictionary(Of String, String)
                payload.Add("title", al)
                ' Time prefix without hour padding, e.g. 9:05 gives "9:05  " followed by the alarm
                ' text.
                payload.Add("body", DateTime.Now.Hour.ToString + ":" + DateTime.Now.Minute.ToString("00") + "  " + al)

                message.Data = payload
                message.Token = dv
                message.Android = New FirebaseAdmin.Messaging.AndroidConfig
                message.Android.Notification = New FirebaseAdmin.Messaging.AndroidNotification
                message.Android.Priority = FirebaseAdmin.Messaging.Priority.High
                message.Android.Notification.Body = DateTime.Now.Hour.ToString + ":" + DateTime.Now.Minute.ToString("00") + "  " + al
                message.Android.Notification.Title = al
                ' The enum member's name is used as the Android notification sound name.
                message.Android.Notification.Sound = sound.ToString
                Await FirebaseMessaging.DefaultInstance.SendAsync(message)


            Catch ex As Exception

            End Try

        End Sub

    End Class

End Module
