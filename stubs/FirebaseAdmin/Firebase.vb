' Stand-in for the Firebase Admin SDK and the push service. The credential is the real
' GoogleCredential; SendAsync writes each message (token, title, body, sound, data) to a file in
' the folder that the setting FCM_OUTBOX (an environment variable, by default "fcm-outbox" in
' the working folder) names, and returns the message id.
Imports Google.Apis.Auth.OAuth2

Namespace FirebaseAdmin
    Public NotInheritable Class AppOptions
        Public Property Credential As GoogleCredential
    End Class

    Public NotInheritable Class FirebaseApp
        Public ReadOnly Property Options As AppOptions
        Public Shared ReadOnly Property DefaultInstance As FirebaseApp

        Private Sub New(options As AppOptions)
            Me.Options = options
        End Sub

        Public Shared Function Create(options As AppOptions) As FirebaseApp
            ' The SDK falls back to application default credentials when the options or the
            ' credential are missing; this stub throws instead.
            If options Is Nothing OrElse options.Credential Is Nothing Then Throw New ArgumentException("A credential is required.")
            If _DefaultInstance IsNot Nothing Then Throw New ArgumentException("The default FirebaseApp already exists.")
            _DefaultInstance = New FirebaseApp(options)
            Return _DefaultInstance
        End Function
    End Class
End Namespace

Namespace FirebaseAdmin.Auth
    ''' <summary>Present because the callers import this namespace; nothing in it is called.</summary>
    Public NotInheritable Class FirebaseAuth
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace FirebaseAdmin.Messaging
    Public Enum Priority
        Normal
        High
    End Enum

    Public NotInheritable Class AndroidNotification
        Public Property Title As String
        Public Property Body As String
        Public Property Sound As String
    End Class

    Public NotInheritable Class AndroidConfig
        Public Property Priority As Priority?
        Public Property Notification As AndroidNotification
    End Class

    Public NotInheritable Class Message
        Public Property Token As String
        Public Property Data As IReadOnlyDictionary(Of String, String)
        Public Property Android As AndroidConfig
    End Class

    Public NotInheritable Class FirebaseMessaging
        Private Shared Instance As FirebaseMessaging
        Private Shared Counter As Integer

        Public Shared ReadOnly Property DefaultInstance As FirebaseMessaging
            Get
                If FirebaseApp.DefaultInstance Is Nothing Then Return Nothing
                If Instance Is Nothing Then Instance = New FirebaseMessaging()
                Return Instance
            End Get
        End Property

        Public Function SendAsync(message As Message) As Task(Of String)
            ' Only a device token is accepted here. The SDK's Message can target a topic or a
            ' condition instead, and the SDK fails unless exactly one target is set. Nothing is
            ' sent to the push service either.
            If message Is Nothing OrElse String.IsNullOrEmpty(message.Token) Then Throw New ArgumentException("A message with a token is required.")
            Dim outbox As String = If(Environment.GetEnvironmentVariable("FCM_OUTBOX"), "fcm-outbox")
            IO.Directory.CreateDirectory(outbox)
            Dim id As String = "projects/stand-in/messages/" & Date.Now.Ticks & "-" & Threading.Interlocked.Increment(Counter)
            Dim lines As New List(Of String) From {"id=" & id, "token=" & message.Token}
            If message.Android IsNot Nothing AndAlso message.Android.Notification IsNot Nothing Then
                lines.Add("priority=" & message.Android.Priority.ToString())
                lines.Add("title=" & message.Android.Notification.Title)
                lines.Add("body=" & message.Android.Notification.Body)
                lines.Add("sound=" & message.Android.Notification.Sound)
            End If
            If message.Data IsNot Nothing Then
                For Each pair As KeyValuePair(Of String, String) In message.Data
                    lines.Add("data." & pair.Key & "=" & pair.Value)
                Next
            End If
            IO.File.WriteAllLines(IO.Path.Combine(outbox, id.Substring(id.LastIndexOf("/"c) + 1) & ".txt"), lines)
            Return Task.FromResult(id)
        End Function
    End Class
End Namespace
