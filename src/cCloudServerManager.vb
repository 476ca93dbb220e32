Imports System.Net
Imports System.Web.Script.Serialization

''' <summary>
''' Talks to the cloud account server whose address is My.Settings.ZenleLixCloudURL. Calls block
''' until the server answers; a server that cannot be reached throws, and the caller handles it.
''' </summary>
Public Class cCloudServerManager

    ''' <summary>
    ''' The sign-in endpoint, relative to the server address.
    ''' </summary>
    Private Const AuthenticatePath As String = "api/authenticate"

    ''' <summary>
    ''' Posts {"UserName": ..., "Password": ...} as JSON to api/authenticate and reads the reply
    ''' into a cAuthResponse. A wrong user name or password is not an error here: the server answers
    ''' with isValidated False and its message in ZenleLixError. Network and HTTP failures throw a
    ''' WebException.
    ''' </summary>
    Public Function AuthenticateUser(ByVal userName As String, ByVal password As String) As cAuthResponse
        Dim serializer As New JavaScriptSerializer
        Dim request As String = serializer.Serialize(New With {.UserName = userName, .Password = password})

        Using client As New WebClient
            client.Encoding = System.Text.Encoding.UTF8
            client.Headers(HttpRequestHeader.ContentType) = "application/json"
            Dim reply As String = client.UploadString(GetServerUrl(AuthenticatePath), "POST", request)
            Return serializer.Deserialize(Of cAuthResponse)(reply)
        End Using
    End Function

    ''' <summary>
    ''' Joins the configured server address and a relative path, whether or not the setting ends
    ''' with a slash.
    ''' </summary>
    Private Function GetServerUrl(ByVal relativePath As String) As String
        Return My.Settings.ZenleLixCloudURL.TrimEnd("/"c) & "/" & relativePath
    End Function

End Class
