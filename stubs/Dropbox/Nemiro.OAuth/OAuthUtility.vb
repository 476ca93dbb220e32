' Stand-in for Nemiro.OAuth's OAuthUtility.PostAsync and the request types it takes
' (HttpParameterCollection, HttpAuthorization, AuthorizationType, ExecuteRequestAsyncCallback).
' Requests to Dropbox's API go to cDropboxEndpoint, the account's folder on this machine.

Namespace Global.Nemiro.OAuth

    Public Delegate Sub ExecuteRequestAsyncCallback(ByVal result As RequestResult)

    Public Enum AuthorizationType
        Bearer
    End Enum

    ''' <summary>The Authorization header of a request: its scheme and the access token.</summary>
    Public Class HttpAuthorization

        Friend ReadOnly AuthorizationType As AuthorizationType
        Friend ReadOnly Value As String

        Public Sub New(ByVal type As AuthorizationType, ByVal value As String)
            Me.AuthorizationType = type
            Me.Value = value
        End Sub

    End Class

    ''' <summary>The body of a request: texts and streams, sent one after the other.</summary>
    Public Class HttpParameterCollection

        Private ReadOnly m_Items As New List(Of Object)

        Public Sub Add(ByVal value As String)
            m_Items.Add(value)
        End Sub

        Public Sub Add(ByVal value As Stream)
            m_Items.Add(value)
        End Sub

        ''' <summary>The body bytes: each text as UTF-8, each stream read from its position to its end.</summary>
        Friend Function ToBytes() As Byte()
            Using oBody As New MemoryStream
                For Each oItem As Object In m_Items
                    If TypeOf oItem Is String Then
                        Dim aText As Byte() = Encoding.UTF8.GetBytes(CStr(oItem))
                        oBody.Write(aText, 0, aText.Length)
                    Else
                        DirectCast(oItem, Stream).CopyTo(oBody)
                    End If
                Next
                Return oBody.ToArray()
            End Using
        End Function

    End Class

    Public Class OAuthUtility

        ''' <summary>
        ''' A request to Dropbox takes a network round trip before its answer comes back. The program
        ''' relies on that: fModelChooser's Load starts the listing and finishes before the answer is
        ''' marshalled to it, and under Mono a form in its Load cannot yet tell that a call comes
        ''' from another thread.
        ''' </summary>
        Private Const RoundTripMilliseconds As Integer = 100

        ''' <summary>
        ''' Posts a request on a worker thread and hands the answer, error statuses included, to the
        ''' callback on that thread. The host of endpoint is ignored; its path names the Dropbox route.
        ''' headers may carry Dropbox-API-Arg; contentType and accessToken (always Nothing here) are
        ''' not used.
        ''' </summary>
        Public Shared Sub PostAsync(ByVal endpoint As String, ByVal parameters As HttpParameterCollection, ByVal authorization As HttpAuthorization, ByVal headers As NameValueCollection, ByVal contentType As String, ByVal accessToken As Object, ByVal callback As ExecuteRequestAsyncCallback)
            ThreadPool.QueueUserWorkItem(
                Sub(state)
                    Thread.Sleep(RoundTripMilliseconds)
                    Dim aBody As Byte() = If(parameters Is Nothing, New Byte() {}, parameters.ToBytes())
                    Dim strApiArg As String = If(headers Is Nothing, Nothing, headers("Dropbox-API-Arg"))
                    Dim strToken As String = Nothing
                    If authorization IsNot Nothing AndAlso authorization.AuthorizationType = AuthorizationType.Bearer Then
                        strToken = authorization.Value
                    End If
                    Dim oReply As cEndpointReply = cDropboxEndpoint.Execute(endpoint, strToken, strApiArg, aBody)
                    If callback IsNot Nothing Then
                        callback(New RequestResult(oReply.StatusCode, oReply.ContentType, oReply.Body))
                    End If
                End Sub)
        End Sub

    End Class

End Namespace
