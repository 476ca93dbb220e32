' Stand-in for Dropbox.Api's Files routes: Files.DownloadAsync(path), whose answer gives the file's
' content through GetContentAsStringAsync; read from the endpoint's files/download answer.

Namespace Global.Dropbox.Api.Files

    ''' <summary>A downloaded file's content.</summary>
    Public Class DownloadResponse

        Private ReadOnly m_Content As Byte()

        Friend Sub New(ByVal content As Byte())
            m_Content = content
        End Sub

        ''' <summary>The content as UTF-8 text.</summary>
        Public Function GetContentAsStringAsync() As Task(Of String)
            Return Task.FromResult(Encoding.UTF8.GetString(m_Content))
        End Function

    End Class

End Namespace

Namespace Global.Dropbox.Api.Files.Routes

    ''' <summary>The Files routes of a DropboxClient. The calls run on a worker thread (Task), as the real ones do.</summary>
    Public Class FilesUserRoutes

        Private ReadOnly m_Client As DropboxClient

        Friend Sub New(ByVal client As DropboxClient)
            m_Client = client
        End Sub

        ''' <summary>Downloads the file at path; a missing path or a folder fails with an ApiException (path/not_found, path/not_file).</summary>
        Public Function DownloadAsync(ByVal path As String) As Task(Of DownloadResponse)
            Return Task.Run(
                Function()
                    Dim dArg As New Dictionary(Of String, Object) From {{"path", path}}
                    Dim oReply = m_Client.Request("https://content.dropboxapi.com/2/files/download", dArg, True)
                    Return New DownloadResponse(oReply.Body)
                End Function)
        End Function

    End Class

End Namespace
