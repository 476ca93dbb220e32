' Stand-in for Dropbox.Api's DropboxClient, ApiException and AuthException. Each call goes to the
' Dropbox endpoint stand-in (Nemiro.OAuth's cDropboxEndpoint), the access token's folder on this
' machine: an unknown token is an AuthException, any other refusal an ApiException.

Namespace Global.Dropbox.Api

    Public Class DropboxClient

        Friend Shared ReadOnly Serializer As New JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}
        Private ReadOnly m_AccessToken As String
        Private ReadOnly m_Users As Global.Dropbox.Api.Users.Routes.UsersUserRoutes
        Private ReadOnly m_Files As Global.Dropbox.Api.Files.Routes.FilesUserRoutes

        Public Sub New(ByVal oauth2AccessToken As String)
            m_AccessToken = oauth2AccessToken
            m_Users = New Global.Dropbox.Api.Users.Routes.UsersUserRoutes(Me)
            m_Files = New Global.Dropbox.Api.Files.Routes.FilesUserRoutes(Me)
        End Sub

        Public ReadOnly Property Users As Global.Dropbox.Api.Users.Routes.UsersUserRoutes
            Get
                Return m_Users
            End Get
        End Property

        Public ReadOnly Property Files As Global.Dropbox.Api.Files.Routes.FilesUserRoutes
            Get
                Return m_Files
            End Get
        End Property

        ''' <summary>
        ''' Sends one route with its argument (RPC routes in the body, content routes in the
        ''' Dropbox-API-Arg header) and returns the 200 answer; otherwise throws with the answer's
        ''' error_summary, or its text, as the message.
        ''' </summary>
        Friend Function Request(ByVal strUrl As String, ByVal oArg As Object, ByVal isContentRoute As Boolean) As Global.Nemiro.OAuth.cEndpointReply
            Dim strArg As String = Serializer.Serialize(oArg)
            Dim oReply As Global.Nemiro.OAuth.cEndpointReply
            If isContentRoute Then
                oReply = Global.Nemiro.OAuth.cDropboxEndpoint.Execute(strUrl, m_AccessToken, strArg, New Byte() {})
            Else
                oReply = Global.Nemiro.OAuth.cDropboxEndpoint.Execute(strUrl, m_AccessToken, Nothing, Encoding.UTF8.GetBytes(strArg))
            End If
            If oReply.StatusCode = 200 Then Return oReply

            Dim strMessage As String = Encoding.UTF8.GetString(oReply.Body)
            If oReply.ContentType = "application/json" Then
                Dim dError As Dictionary(Of String, Object) = ParseJson(oReply.Body)
                If dError IsNot Nothing AndAlso dError.ContainsKey("error_summary") Then strMessage = CStr(dError("error_summary"))
            End If
            If oReply.StatusCode = 401 Then Throw New AuthException(strMessage)
            Throw New ApiException(strMessage)
        End Function

        Friend Shared Function ParseJson(ByVal aBody As Byte()) As Dictionary(Of String, Object)
            Return TryCast(Serializer.DeserializeObject(Encoding.UTF8.GetString(aBody)), Dictionary(Of String, Object))
        End Function

    End Class

    ''' <summary>A route's error answer (a 409 such as path/not_found, or a 400); Message is its error_summary.</summary>
    Public Class ApiException
        Inherits Exception

        Friend Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class

    ''' <summary>The access token was refused (401, invalid_access_token).</summary>
    Public Class AuthException
        Inherits ApiException

        Friend Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class

End Namespace
