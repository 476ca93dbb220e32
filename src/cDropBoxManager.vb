' Talks to Dropbox for the rest of the program: it downloads a model file, reports free space, and
' deletes, uploads and lists remote items. Every method except GetStorageInfo starts a request and
' returns at once, and the result comes back later through one of the four events. Downloads use a
' WebClient against a URL with the token in the query. Storage uses the Dropbox.Api SDK and blocks
' until it has an answer. Delete, upload and list post to the v2 endpoints through Nemiro.OAuth,
' and each sends its answer to a private callback that raises the matching event.
Imports System.Collections.Specialized
Imports Dropbox.Api
Imports Nemiro.OAuth
Imports System.IO
Imports System.Net
Imports System.Web.Script.Serialization

Public Class cDropboxManager
#Region "Eventss"
    Public Event RequestCompleted(status As Boolean, filePath As String)
    Public Event ItemDeleted(status As Boolean, message As String)
    Public Event UploadFileResult(status As Boolean, message As String)
    Public Event UpdatedDropboxFiles(result As RequestResult)
#End Region

    Public InvokeRequired = False
    ''' <summary>
    ''' Written by DownloadFileFromDropbox and read by FileDownloadCompleted to name the saved file,
    ''' so the handler always uses the name from the most recent download call.
    ''' </summary>
    Dim m_FileName As String = String.Empty

#Region "Dropbox File Download"

    ''' <summary>
    ''' Reports only through RequestCompleted. The token comes from the service configured for the
    ''' selected cloud.
    ''' </summary>
    Public Sub DownloadFileFromDropbox(ByVal FileName As String)
        m_FileName = FileName
        Dim dropCloud As cAvailableCloudService = cCommon.GetConfiguredService(xAppViewer.SelectedCloud)
        ' For FileName "a.edb" this gives ".../files/auto/UploadedModels/a.edb", and the access
        ' token is then added as a query parameter.
        Dim strRemoteModelPath As String = String.Format("https://api-content.dropbox.com/1/files/auto{0}/{1}", "/UploadedModels", FileName)
        Dim downloadUri As Uri = New Uri(String.Format("{0}?access_token={1}", strRemoteModelPath, dropCloud.CliendToken))
        Dim dropboxclient As New Net.WebClient
        ' The handler is attached before the download starts so that the completion cannot be
        ' missed.
        AddHandler dropboxclient.DownloadDataCompleted, AddressOf FileDownloadCompleted
        dropboxclient.DownloadDataAsync(downloadUri)
    End Sub

    ''' <summary>
    ''' Saves the downloaded bytes as TempPath\m_FileName. RequestCompleted is raised in every case,
    ''' with False after a transfer error or any exception, and still carries the intended path.
    ''' </summary>
    Private Sub FileDownloadCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        Dim isSuccess As Boolean = False
        Dim filePath As String = xAppViewer.TempPath & "\" & m_FileName
        Try
            If e.Error Is Nothing Then
                ' This cast is valid because the handler is only subscribed to
                ' DownloadDataCompleted, whose arguments are DownloadDataCompletedEventArgs.
                Dim b As Byte() = CType(e, System.Net.DownloadDataCompletedEventArgs).Result
                Dim ss As New System.IO.MemoryStream(b, 0, b.Length)
                Dim sr As New System.IO.StreamReader(ss)
                sr.ReadToEnd()
                If (Not Directory.Exists(xAppViewer.TempPath)) Then
                    Directory.CreateDirectory(xAppViewer.TempPath)
                End If
                ' MemoryStream.WriteTo copies the whole buffer whatever the stream's position is,
                ' so the ReadToEnd above does not shorten the saved file. FileMode.Create replaces
                ' an existing file with the same name.
                Using newFile As New FileStream(filePath, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                    ss.WriteTo(newFile)
                End Using
                ss.Close()
                isSuccess = True
            End If
        Catch ex As Exception
        End Try
        'Raise the Event
        RaiseEvent RequestCompleted(isSuccess, filePath)
    End Sub
#End Region

#Region "Get Storage Info"
    ''' <summary>
    ''' Returns allocated minus used space divided by 1024, so 2,147,483,648 allocated and
    ''' 1,073,741,824 used give 1,048,576. Any failure returns 0.0, including an allocation that is
    ''' not individual, where AsIndividual is Nothing.
    ''' </summary>
    Public Function GetStorageInfo() As Double
        GetStorageInfo = 0.0
        Try
            Dim dropCloud As cAvailableCloudService = cCommon.GetConfiguredService(xAppViewer.SelectedCloud)
            Dim client = New DropboxClient(dropCloud.CliendToken)
            ' .Result blocks the calling thread until the SDK call finishes.
            Dim storageInfo = client.Users.GetSpaceUsageAsync().Result
            GetStorageInfo = storageInfo.Allocation.AsIndividual.Value.Allocated / 1024.0 - storageInfo.Used / 1024.0
        Catch ex As Exception
        End Try
    End Function
#End Region

#Region "Dropbox Delete Item"

    ''' <summary>
    ''' Sends {"path": path} exactly as given, with no leading slash added. The outcome arrives
    ''' through FileOperation_Result as ItemDeleted.
    ''' </summary>
    Public Sub DeleteDropboxItem(ByVal path As String, ByVal accessToken As String)
        Dim auth = New HttpAuthorization(AuthorizationType.Bearer, accessToken)
        Dim serializer = New JavaScriptSerializer
        Dim json = serializer.Serialize(New With {.path = path})
        Dim url = "https://api.dropboxapi.com/2/files/delete_v2"
        Dim body = New HttpParameterCollection()
        body.Add(json)
        OAuthUtility.PostAsync(url, body, auth, Nothing, "application/json", Nothing, New ExecuteRequestAsyncCallback(AddressOf FileOperation_Result))
    End Sub

    ''' <summary>
    ''' A 404 or 409 whose body has an "error" field counts as success with ModelAlreadyDeleted. For
    ''' any other failure with an error, such as a 500 with error "x", the message becomes "Could
    ''' not delete the model. x.".
    ''' </summary>
    Private Sub FileOperation_Result(ByVal result As RequestResult)
        Dim message As String
        If result.StatusCode = 200 Then
            message = String.Empty
            'Raise the Event
            RaiseEvent ItemDeleted(True, message)
        Else
            message = xMessages.FailedToDeleteModel
            If CType(result, UniValue).HasValue Then
                If CType(result, UniValue).ContainsKey("error") Then
                    If result.StatusCode = 404 Or result.StatusCode = 409 Then
                        message = xMessages.ModelAlreadyDeleted
                        'Raise the Event
                        RaiseEvent ItemDeleted(True, message)
                        ' Leaving here stops the failure event below from being raised as well.
                        Exit Sub
                    Else
                        message = message & " " & CType(result, UniValue)("error").ToString & "."
                    End If
                End If
            End If
            'Raise the Event
            RaiseEvent ItemDeleted(False, message)
        End If
    End Sub

#End Region

#Region "Dropbox File Upload"
    ''' <summary>
    ''' Backslashes become slashes, so "Models\a.edb" is uploaded as "/Models/a.edb". For a local
    ''' directory nothing is uploaded. Instead the remote folder is listed without a leading slash,
    ''' and UploadFileResult reports whether that request returned 200.
    ''' </summary>
    Public Sub UploadFile(ByVal localPath As String, ByVal serverPath As String, ByVal accessToken As String)
        serverPath = serverPath.Replace("\", "/")
        If File.GetAttributes(localPath).HasFlag(FileAttributes.Directory) Then
            'Check if path is directory
            Dim auth = New HttpAuthorization(AuthorizationType.Bearer, accessToken)
            Dim serializer = New JavaScriptSerializer
            Dim json = serializer.Serialize(New With {.path = serverPath})
            Dim url = "https://api.dropboxapi.com/2/files/list_folder"
            Dim body = New HttpParameterCollection()
            body.Add(json)
            OAuthUtility.PostAsync(url, body, auth, Nothing, "application/json", Nothing, New ExecuteRequestAsyncCallback(AddressOf UploadFile_Result))
            Exit Sub
        Else
            Dim headers = New NameValueCollection()
            '' Create the file stream
            Dim fs As New FileStream(localPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            '' Create an object to describe file
            Dim fileInfo As UniValue = UniValue.Empty
            ' With mode "add" and autorename off, a file that already exists at this path is kept,
            ' and the request fails instead of creating a copy.
            fileInfo("path") = "/" & serverPath
            fileInfo("mode") = "add"
            fileInfo("autorename") = False
            fileInfo("mute") = False
            ' The body holds the raw file bytes, so the upload arguments travel as JSON in this
            ' header.
            headers.Add("Dropbox-API-Arg", fileInfo.ToString())

            Dim auth = New HttpAuthorization(AuthorizationType.Bearer, accessToken)
            Dim url = "https://content.dropboxapi.com/2/files/upload"
            Dim body = New HttpParameterCollection()
            ' The stream stays open until the callback closes it.
            body.Add(fs)

            ' The file is closed once the answer is in.
            OAuthUtility.PostAsync(url, body, auth, headers, "application/octet-stream", Nothing, _
                                       New ExecuteRequestAsyncCallback(Sub(result)
                                                                           fs.Close()
                                                                           UploadFile_Result(result)
                                                                       End Sub))
        End If
    End Sub

    ''' <summary>
    ''' On failure the message names the status code, or uses the body's "error" value when there is
    ''' one.
    ''' </summary>
    Private Sub UploadFile_Result(ByVal result As RequestResult)
        Dim message As String
        Dim status As Boolean = False
        If result.StatusCode = 200 Then
            message = String.Empty
            status = True
            'Raise the Event
            RaiseEvent UploadFileResult(status, message)
        Else
            ' An answer without an error field, such as a gateway's error page, still fails.
            message = $"Could not upload the file ({result.StatusCode})."
            If CType(result, UniValue)("error").HasValue Then
                message = CType(result, UniValue)("error").ToString
            End If
            'Raise the Event
            RaiseEvent UploadFileResult(status, message)
        End If
    End Sub

#End Region

#Region "Get DropBox Files"

    ''' <summary>
    ''' The path gets a leading slash, so "UploadedModels" becomes "/UploadedModels" and an empty
    ''' inPath becomes "/".
    ''' </summary>
    Public Sub GetDropboxFiles(ByVal inPath As String, ByVal accessToken As String)
        Dim auth = New HttpAuthorization(AuthorizationType.Bearer, accessToken)
        Dim serializer = New JavaScriptSerializer
        Dim json = serializer.Serialize(New With {.path = "/" & inPath})
        Dim url = "https://api.dropboxapi.com/2/files/list_folder"
        Dim body = New HttpParameterCollection()
        body.Add(json)
        OAuthUtility.PostAsync(url, body, auth, Nothing, "application/json", Nothing, New ExecuteRequestAsyncCallback(AddressOf UpdateList_Result))
    End Sub

    ''' <summary>
    ''' The raw result is passed on without checking its status, so subscribers must look at
    ''' StatusCode themselves.
    ''' </summary>
    Private Sub UpdateList_Result(ByVal result As RequestResult)
        'Raise the Event
        RaiseEvent UpdatedDropboxFiles(result)
    End Sub

#End Region

End Class
