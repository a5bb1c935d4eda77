' Sends alarm push notifications through Firebase Cloud Messaging to every device token in
' AndroidDv. Iniciar must run first: it creates the default Firebase app and stores the credential
' path. EnvioAlarmas recreates the app from that path if no default instance exists, then passes
' the text and sound to a SendPush. The SendPush constructor starts a background thread that walks
' the token list and sends one message per device.
Imports Google.Apis.Auth.OAuth2
Imports FirebaseAdmin
Imports FirebaseAdmin.Auth

Imports System.Threading
Imports FirebaseAdmin.Messaging


Module ComFirebase
    Public AlarToSend As New List(Of KeyValuePair(Of Alarma.Sounds, String))
    Private EnviandoAlar As Boolean
    Public AndroidDv As New List(Of String)
    Private RutaFile As String
    Sub Iniciar(ruta As String)
        Dim credential As GoogleCredential = GoogleCredential.FromFile(ruta)

        Dim appOptions = New AppOptions() With {
          .Credential = credential
        }
        FirebaseApp.Create(appOptions)

        RutaFile = ruta
    End Sub

    Public Sub EnvioAlarmas(txt As String, snd As Alarma.Sounds)
        If IsNothing(FirebaseApp.DefaultInstance) Then
            Dim credential As GoogleCredential = GoogleCredential.FromFile(RutaFile)
            Dim appOptions = New AppOptions() With {
          .Credential = credential
        }
            FirebaseApp.Create(appOptions)
        End If
        Dim r As New SendPush(txt, snd)
    End Sub

    Public Class SendPush
        Private Texto As String
        Private Sonido As Alarma.Sounds
        Public Sub New(txt As String, snd As Alarma.Sounds)
            Texto = txt
            Sonido = snd
            ' The thread lets EnvioAlarmas return without waiting for any delivery.
            Dim h As New System.Threading.Thread(AddressOf EnvioAlarmas)
            h.Start()
        End Sub
        Private Sub EnvioAlarmas()

            For Each s As String In AndroidDv
                sendAl(s, Texto, Sonido)
                Thread.Sleep(100)
            Next
        End Sub

        ''' <summary>
        ''' As an Async Sub, each send is not awaited by the loop, so the 100 ms pause only spaces
        ''' out the starts. Any send error is caught and dropped.
        ''' </summary>
        Private Async Sub sendAl(dv As String, al As String, sound As Alarma.Sounds)
            Dim mss As New Message
            Dim data As New Dictionary(Of String, String)
            data.Add("title", al)
            ' The time prefix is hour:minute without zero padding, so 9:05 appears as 9:5.
            data.Add("body", Date.Now.Hour.ToString + ":" + Date.Now.Minute.ToString + "  " + al)
            mss.Data = data
            mss.Token = dv
            mss.Android = New AndroidConfig
            mss.Android.Notification = New FirebaseAdmin.Messaging.AndroidNotification
            mss.Android.Priority = Priority.High
            mss.Android.Notification.Body = Date.Now.Hour.ToString + ":" + Date.Now.Minute.ToString + "  " + al
            mss.Android.Notification.Title = al
            ' The device receives the enum member's name as the sound.
            mss.Android.Notification.Sound = sound.ToString
            Try
                Await FirebaseMessaging.DefaultInstance.SendAsync(mss)
            Catch ex As Exception

            End Try

        End Sub
    End Class


End Module
