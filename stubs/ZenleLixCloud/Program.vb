' Stand-in for the cloud account server that the program signs in to (cCloudServerManager).
' Listens on loopback with HttpListener:
'   GET  /                  200, so the client can tell the server is there.
'   POST /api/authenticate  body {"UserName": ..., "Password": ...}; answers
'                           {"isValidated", "ZenleLixError", "UserInfo": {"UserID", "Username", "Name"},
'                            "AvailableServices": [{"CloudStorage": "Dropbox", "CliendToken"}]}.
' Users come from a tab-separated file: user name, password, user id, name, Dropbox token.
' Usage: mono ZenleLixCloud.exe [users file] [prefix]
'   users file: else ZENLELIX_CLOUD_USERS, else users.txt next to the program.
'   prefix:     else ZENLELIX_CLOUD_PREFIX, else http://localhost:5080/.
' Ctrl+C stops it; SIGTERM ends the process.

''' <summary>
''' The cloud server stand-in: a single-threaded request loop over an HttpListener.
''' </summary>
Module Program

    Private Const DefaultPrefix As String = "http://localhost:5080/"
    Private Const InvalidCredentials As String = "Invalid user name or password."

    Private m_Listener As HttpListener
    Private m_UsersFile As String

    Function Main(ByVal args As String()) As Integer
        m_UsersFile = FirstOf(If(args.Length > 0, args(0), Nothing), Environment.GetEnvironmentVariable("ZENLELIX_CLOUD_USERS"),
                              Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "users.txt"))
        Dim prefix As String = FirstOf(If(args.Length > 1, args(1), Nothing), Environment.GetEnvironmentVariable("ZENLELIX_CLOUD_PREFIX"), DefaultPrefix)
        If Not prefix.EndsWith("/") Then prefix &= "/"

        If Not File.Exists(m_UsersFile) Then
            Console.Error.WriteLine("Users file not found: " & m_UsersFile)
            Return 1
        End If

        m_Listener = New HttpListener
        m_Listener.Prefixes.Add(prefix)
        m_Listener.Start()
        AddHandler Console.CancelKeyPress, AddressOf OnCancelKeyPress
        Console.WriteLine("Cloud server stand-in listening on {0} (users from {1})", prefix, m_UsersFile)

        Do While m_Listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = m_Listener.GetContext()
            Catch ex As Exception
                ' Stop from Ctrl+C ends the wait with an exception.
                Exit Do
            End Try
            Try
                HandleRequest(context)
            Catch ex As Exception
                Console.Error.WriteLine("Request failed: " & ex.Message)
                Try
                    context.Response.StatusCode = 500
                    context.Response.Close()
                Catch
                End Try
            End Try
        Loop

        Console.WriteLine("Cloud server stand-in stopped.")
        Return 0
    End Function

    Private Sub OnCancelKeyPress(ByVal sender As Object, ByVal e As ConsoleCancelEventArgs)
        e.Cancel = True
        m_Listener.Stop()
    End Sub

    Private Function FirstOf(ByVal ParamArray values As String()) As String
        For Each value As String In values
            If Not String.IsNullOrEmpty(value) Then Return value
        Next
        Return Nothing
    End Function

    Private Sub HandleRequest(ByVal context As HttpListenerContext)
        Dim request As HttpListenerRequest = context.Request
        Dim localPath As String = request.Url.AbsolutePath.TrimEnd("/"c)

        If request.HttpMethod = "GET" AndAlso localPath = "" Then
            Respond(context, 200, "text/plain", "Cloud server stand-in")
        ElseIf localPath = "/api/authenticate" Then
            If request.HttpMethod <> "POST" Then
                Respond(context, 405, "text/plain", "Method not allowed")
                Return
            End If
            Dim body As String
            Using reader As New StreamReader(request.InputStream, Encoding.UTF8)
                body = reader.ReadToEnd()
            End Using
            Dim credentials As Dictionary(Of String, Object)
            Try
                credentials = New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(body)
            Catch ex As Exception
                credentials = Nothing
            End Try
            If credentials Is Nothing Then
                Respond(context, 400, "text/plain", "Expected a JSON object with UserName and Password.")
                Return
            End If
            Dim reply As Dictionary(Of String, Object) = Authenticate(GetText(credentials, "UserName"), GetText(credentials, "Password"))
            Console.WriteLine("Sign-in {0}: {1}", GetText(credentials, "UserName"), If(CBool(reply("isValidated")), "validated", "refused"))
            Respond(context, 200, "application/json", New JavaScriptSerializer().Serialize(reply))
        Else
            Respond(context, 404, "text/plain", "Not found")
        End If
    End Sub

    Private Function GetText(ByVal values As Dictionary(Of String, Object), ByVal key As String) As String
        Dim value As Object = Nothing
        If values.TryGetValue(key, value) AndAlso value IsNot Nothing Then Return value.ToString()
        Return ""
    End Function

    ''' <summary>
    ''' Looks the user up in the users file, read again on every sign-in so edits apply at once.
    ''' User names compare without case, passwords exactly.
    ''' </summary>
    Private Function Authenticate(ByVal userName As String, ByVal password As String) As Dictionary(Of String, Object)
        Dim reply As New Dictionary(Of String, Object)
        reply("isValidated") = False
        reply("ZenleLixError") = InvalidCredentials
        reply("UserInfo") = Nothing
        reply("AvailableServices") = New List(Of Object)

        For Each line As String In File.ReadAllLines(m_UsersFile, Encoding.UTF8)
            If line.Trim() = "" OrElse line.StartsWith("#") Then Continue For
            Dim fields As String() = line.Split(ControlChars.Tab)
            If fields.Length < 4 Then Continue For
            If Not String.Equals(fields(0), userName, StringComparison.OrdinalIgnoreCase) Then Continue For
            If fields(1) <> password Then Exit For

            reply("isValidated") = True
            reply("ZenleLixError") = Nothing
            Dim user As New Dictionary(Of String, Object)
            user("UserID") = fields(2)
            user("Username") = fields(0)
            user("Name") = fields(3)
            reply("UserInfo") = user
            Dim dropboxToken As String = If(fields.Length > 4, fields(4).Trim(), "")
            If dropboxToken <> "" Then
                Dim service As New Dictionary(Of String, Object)
                service("CloudStorage") = "Dropbox"
                service("CliendToken") = dropboxToken
                reply("AvailableServices").Add(service)
            End If
            Exit For
        Next
        Return reply
    End Function

    Private Sub Respond(ByVal context As HttpListenerContext, ByVal statusCode As Integer, ByVal contentType As String, ByVal text As String)
        Dim data As Byte() = Encoding.UTF8.GetBytes(text)
        context.Response.StatusCode = statusCode
        context.Response.ContentType = contentType & "; charset=utf-8"
        context.Response.ContentLength64 = data.Length
        context.Response.OutputStream.Write(data, 0, data.Length)
        context.Response.Close()
    End Sub

End Module
