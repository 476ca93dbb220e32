' Stand-in for the Dropbox HTTP API v2 servers (api.dropboxapi.com, content.dropboxapi.com), shared by
' the Nemiro.OAuth and Dropbox.Api stand-ins. Each account is a folder on this machine named after its
' access token: %DROPBOX_STANDIN_ROOT%/<token>/ holds the account's files and folders. The routes the
' program calls are answered from that folder with Dropbox's status codes and JSON bodies.
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography

<Assembly: InternalsVisibleTo("Dropbox.Api")>

Namespace Global.Nemiro.OAuth

    ''' <summary>
    ''' One answer of the endpoint: HTTP status, content type, body, and for a download the
    ''' Dropbox-API-Result header (the file's metadata as JSON).
    ''' </summary>
    Friend Class cEndpointReply
        Friend StatusCode As Integer
        Friend ContentType As String
        Friend Body As Byte()
        Friend ApiResult As String
    End Class

    ''' <summary>
    ''' Dispatches a request by the route in its URL path (the host is ignored). Dropbox paths are
    ''' case-insensitive: each name is matched ignoring case and the stored case is shown.
    ''' </summary>
    Friend NotInheritable Class cDropboxEndpoint

        Private Const ROOT_VARIABLE As String = "DROPBOX_STANDIN_ROOT"
        Private Const ALLOCATION_VARIABLE As String = "DROPBOX_STANDIN_ALLOCATION"
        ''' <summary>The allocation of a Dropbox Basic account, 2 GiB, when the variable is not set.</summary>
        Private Const DEFAULT_ALLOCATION As ULong = 2147483648UL

        Private Shared ReadOnly m_Lock As New Object
        Private Shared ReadOnly m_Serializer As New JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}

        ''' <summary>
        ''' The folder holding one folder per access token: DROPBOX_STANDIN_ROOT, or
        ''' DropboxStandIn under the local application data folder when it is not set.
        ''' </summary>
        Friend Shared ReadOnly Property RootDirectory As String
            Get
                Dim strRoot As String = Environment.GetEnvironmentVariable(ROOT_VARIABLE)
                If String.IsNullOrEmpty(strRoot) Then
                    strRoot = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "DropboxStandIn")
                End If
                Return strRoot
            End Get
        End Property

        ''' <summary>
        ''' Answers one request. apiArg is the Dropbox-API-Arg header (the argument of files/upload
        ''' and files/download); the other routes take their argument as JSON in the body.
        ''' </summary>
        Friend Shared Function Execute(ByVal url As String, ByVal accessToken As String, ByVal apiArg As String, ByVal body As Byte()) As cEndpointReply
            Dim strRoute As String = New Uri(url).AbsolutePath.TrimStart("/"c)
            If strRoute.StartsWith("2/") Then strRoute = strRoute.Substring(2)
            Dim strAccount As String = AccountDirectory(accessToken)
            If strAccount Is Nothing Then
                Return ErrorReply(401, "invalid_access_token", Tagged("invalid_access_token"))
            End If
            Try
                Dim strArg As String
                If strRoute = "files/upload" OrElse strRoute = "files/download" Then
                    strArg = apiArg
                Else
                    strArg = Encoding.UTF8.GetString(If(body, New Byte() {}))
                End If
                ' Routes without an argument get "null" (Mono's serializer does not read a bare null).
                Dim dArg As Dictionary(Of String, Object) = Nothing
                If Not String.IsNullOrWhiteSpace(strArg) AndAlso strArg.Trim() <> "null" Then
                    dArg = TryCast(m_Serializer.DeserializeObject(strArg), Dictionary(Of String, Object))
                End If
                SyncLock m_Lock
                    Select Case strRoute
                        Case "files/list_folder"
                            Return ListFolder(strAccount, dArg)
                        Case "files/delete_v2"
                            Return Delete(strAccount, dArg)
                        Case "files/upload"
                            Return Upload(strAccount, dArg, body)
                        Case "files/download"
                            Return Download(strAccount, dArg)
                        Case "users/get_current_account"
                            Return JsonReply(200, New Dictionary(Of String, Object) From {{"account_id", "dbid:" & Hash(accessToken)}})
                        Case "users/get_space_usage"
                            Return SpaceUsage(strAccount)
                        Case Else
                            Return TextReply(404, "Unknown API function: """ & strRoute & """")
                    End Select
                End SyncLock
            Catch ex As ArgumentException
                ' A body that is not JSON, a missing or malformed path: Dropbox answers 400 in text.
                Return TextReply(400, "Error in call to API function """ & strRoute & """: " & ex.Message)
            Catch ex As Exception
                ' A failure reading or writing the account's folder: a server error, as text.
                Return TextReply(500, ex.Message)
            End Try
        End Function

#Region "Routes"

        Private Shared Function ListFolder(ByVal strAccount As String, ByVal dArg As Dictionary(Of String, Object)) As cEndpointReply
            Dim strLocal As String = Resolve(strAccount, ArgPath(dArg, True))
            If strLocal Is Nothing Then
                Return ErrorReply(409, "path/not_found", Tagged("path", "path", Tagged("not_found")))
            End If
            If Not Directory.Exists(strLocal) Then
                Return ErrorReply(409, "path/not_folder", Tagged("path", "path", Tagged("not_folder")))
            End If
            Dim lEntries As New List(Of Object)
            For Each strEntry As String In Directory.GetFileSystemEntries(strLocal)
                lEntries.Add(Metadata(strAccount, strEntry, True))
            Next
            Return JsonReply(200, New Dictionary(Of String, Object) From {{"entries", lEntries}, {"has_more", False}})
        End Function

        ''' <summary>Deletes a file, or a folder with everything in it; answers the deleted item's metadata.</summary>
        Private Shared Function Delete(ByVal strAccount As String, ByVal dArg As Dictionary(Of String, Object)) As cEndpointReply
            Dim strLocal As String = Resolve(strAccount, ArgPath(dArg, False))
            If strLocal Is Nothing Then
                Return ErrorReply(409, "path_lookup/not_found", Tagged("path_lookup", "path_lookup", Tagged("not_found")))
            End If
            Dim dMetadata As Dictionary(Of String, Object) = Metadata(strAccount, strLocal, True)
            If Directory.Exists(strLocal) Then
                Directory.Delete(strLocal, True)
            Else
                File.Delete(strLocal)
            End If
            Return JsonReply(200, New Dictionary(Of String, Object) From {{"metadata", dMetadata}})
        End Function

        ''' <summary>
        ''' Writes the body to the path, creating missing parent folders. A folder at the path, a file
        ''' on the way, or (unless mode is overwrite) a file with other contents is a conflict; a file
        ''' with the same contents is left as it is, as Dropbox does.
        ''' </summary>
        Private Shared Function Upload(ByVal strAccount As String, ByVal dArg As Dictionary(Of String, Object), ByVal body As Byte()) As cEndpointReply
            Dim aNames As String() = Segments(ArgPath(dArg, False))
            Dim oMode As Object = If(dArg.ContainsKey("mode"), dArg("mode"), "add")
            If TypeOf oMode Is Dictionary(Of String, Object) Then oMode = DirectCast(oMode, Dictionary(Of String, Object))(".tag")
            body = If(body, New Byte() {})

            Dim strLocal As String = strAccount
            For iName As Integer = 0 To aNames.Length - 2
                Dim strFound As String = FindEntry(strLocal, aNames(iName))
                If strFound Is Nothing Then
                    strFound = Path.Combine(strLocal, aNames(iName))
                    Directory.CreateDirectory(strFound)
                ElseIf File.Exists(strFound) Then
                    Return ConflictReply("file_ancestor")
                End If
                strLocal = strFound
            Next
            Dim strTarget As String = FindEntry(strLocal, aNames(aNames.Length - 1))
            If strTarget Is Nothing Then
                strTarget = Path.Combine(strLocal, aNames(aNames.Length - 1))
                File.WriteAllBytes(strTarget, body)
            ElseIf Directory.Exists(strTarget) Then
                Return ConflictReply("folder")
            ElseIf Not File.ReadAllBytes(strTarget).SequenceEqual(body) Then
                If CStr(oMode) <> "overwrite" Then Return ConflictReply("file")
                File.WriteAllBytes(strTarget, body)
            End If
            Return JsonReply(200, Metadata(strAccount, strTarget, False))
        End Function

        Private Shared Function Download(ByVal strAccount As String, ByVal dArg As Dictionary(Of String, Object)) As cEndpointReply
            Dim strLocal As String = Resolve(strAccount, ArgPath(dArg, False))
            If strLocal Is Nothing Then
                Return ErrorReply(409, "path/not_found", Tagged("path", "path", Tagged("not_found")))
            End If
            If Directory.Exists(strLocal) Then
                Return ErrorReply(409, "path/not_file", Tagged("path", "path", Tagged("not_file")))
            End If
            Dim oReply As New cEndpointReply
            oReply.StatusCode = 200
            oReply.ContentType = "application/octet-stream"
            oReply.Body = File.ReadAllBytes(strLocal)
            oReply.ApiResult = m_Serializer.Serialize(Metadata(strAccount, strLocal, False))
            Return oReply
        End Function

        ''' <summary>Used is the size of every file in the account's folder; the allocation comes from DROPBOX_STANDIN_ALLOCATION (bytes).</summary>
        Private Shared Function SpaceUsage(ByVal strAccount As String) As cEndpointReply
            Dim lUsed As Long = 0
            For Each strFile As String In Directory.GetFiles(strAccount, "*", SearchOption.AllDirectories)
                lUsed += New FileInfo(strFile).Length
            Next
            Dim lAllocated As ULong
            If Not ULong.TryParse(Environment.GetEnvironmentVariable(ALLOCATION_VARIABLE), lAllocated) Then
                lAllocated = DEFAULT_ALLOCATION
            End If
            Dim dAllocation As Dictionary(Of String, Object) = Tagged("individual")
            dAllocation("allocated") = lAllocated
            Return JsonReply(200, New Dictionary(Of String, Object) From {{"used", lUsed}, {"allocation", dAllocation}})
        End Function

#End Region

#Region "Paths"

        ''' <summary>The account's folder for a token, or Nothing for an unknown token.</summary>
        Private Shared Function AccountDirectory(ByVal accessToken As String) As String
            If String.IsNullOrEmpty(accessToken) OrElse accessToken.IndexOfAny(New Char() {"/"c, "\"c}) >= 0 OrElse accessToken.Trim("."c).Length = 0 Then
                Return Nothing
            End If
            Dim strAccount As String = Path.Combine(RootDirectory, accessToken)
            Return If(Directory.Exists(strAccount), strAccount, Nothing)
        End Function

        ''' <summary>
        ''' The "path" argument. It must start with "/"; the root ("" or "/") only where allowRoot
        ''' (list_folder). Otherwise an ArgumentException, which becomes a 400 answer.
        ''' </summary>
        Private Shared Function ArgPath(ByVal dArg As Dictionary(Of String, Object), ByVal allowRoot As Boolean) As String
            If dArg Is Nothing OrElse Not dArg.ContainsKey("path") OrElse Not TypeOf dArg("path") Is String Then
                Throw New ArgumentException("request body: missing required field 'path'")
            End If
            Dim strPath As String = CStr(dArg("path"))
            If Not (strPath.StartsWith("/") OrElse (strPath.Length = 0 AndAlso allowRoot)) OrElse (Segments(strPath).Length = 0 AndAlso Not allowRoot) Then
                Throw New ArgumentException(String.Format("request body: path: '{0}' did not match pattern '(/(.|[\r\n])*)?|id:.*|(ns:[0-9]+(/.*)?)'", strPath))
            End If
            Return strPath
        End Function

        Private Shared Function Segments(ByVal strPath As String) As String()
            Return strPath.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        ''' <summary>The entry of a folder whose name matches ignoring case, or Nothing.</summary>
        Private Shared Function FindEntry(ByVal strFolder As String, ByVal strName As String) As String
            If Not Directory.Exists(strFolder) Then Return Nothing
            Return Directory.GetFileSystemEntries(strFolder).FirstOrDefault(Function(e) String.Equals(Path.GetFileName(e), strName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>The local file or folder for a Dropbox path, or Nothing when it does not exist.</summary>
        Private Shared Function Resolve(ByVal strAccount As String, ByVal strPath As String) As String
            Dim strLocal As String = strAccount
            For Each strName As String In Segments(strPath)
                strLocal = FindEntry(strLocal, strName)
                If strLocal Is Nothing Then Return Nothing
            Next
            Return strLocal
        End Function

        ''' <summary>
        ''' Dropbox metadata of a file or folder: name, path_display (stored case), path_lower, id, and
        ''' for a file its size and times. withTag adds ".tag" (list_folder and delete_v2 entries).
        ''' </summary>
        Private Shared Function Metadata(ByVal strAccount As String, ByVal strLocal As String, ByVal withTag As Boolean) As Dictionary(Of String, Object)
            Dim strDisplay As String = strLocal.Substring(strAccount.Length).Replace(Path.DirectorySeparatorChar, "/"c)
            Dim isFolder As Boolean = Directory.Exists(strLocal)
            Dim dMetadata As New Dictionary(Of String, Object)
            If withTag Then dMetadata(".tag") = If(isFolder, "folder", "file")
            dMetadata("name") = Path.GetFileName(strLocal)
            dMetadata("path_lower") = strDisplay.ToLowerInvariant()
            dMetadata("path_display") = strDisplay
            dMetadata("id") = "id:" & Hash(strDisplay.ToLowerInvariant())
            If Not isFolder Then
                Dim strModified As String = File.GetLastWriteTimeUtc(strLocal).ToString("yyyy-MM-ddTHH:mm:ssZ", Globalization.CultureInfo.InvariantCulture)
                dMetadata("client_modified") = strModified
                dMetadata("server_modified") = strModified
                dMetadata("size") = New FileInfo(strLocal).Length
            End If
            Return dMetadata
        End Function

        ''' <summary>22 URL-safe characters derived from the text, the length of a Dropbox id.</summary>
        Private Shared Function Hash(ByVal strText As String) As String
            Using oSha As SHA1 = SHA1.Create()
                Dim aHash As Byte() = oSha.ComputeHash(Encoding.UTF8.GetBytes(strText))
                Return Convert.ToBase64String(aHash, 0, 16).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
            End Using
        End Function

#End Region

#Region "Replies"

        ''' <summary>A Dropbox union value: {".tag": tag} and, when given, {member: value}.</summary>
        Private Shared Function Tagged(ByVal strTag As String, Optional ByVal strMember As String = Nothing, Optional ByVal oValue As Object = Nothing) As Dictionary(Of String, Object)
            Dim dTagged As New Dictionary(Of String, Object) From {{".tag", strTag}}
            If strMember IsNot Nothing Then dTagged(strMember) = oValue
            Return dTagged
        End Function

        ''' <summary>An upload's conflict: error path, reason conflict, and what is in the way.</summary>
        Private Shared Function ConflictReply(ByVal strConflict As String) As cEndpointReply
            Return ErrorReply(409, "path/conflict/" & strConflict, Tagged("path", "reason", Tagged("conflict", "conflict", Tagged(strConflict))))
        End Function

        Private Shared Function ErrorReply(ByVal iStatus As Integer, ByVal strSummary As String, ByVal dError As Dictionary(Of String, Object)) As cEndpointReply
            Return JsonReply(iStatus, New Dictionary(Of String, Object) From {{"error_summary", strSummary & "/.."}, {"error", dError}})
        End Function

        Private Shared Function JsonReply(ByVal iStatus As Integer, ByVal oValue As Object) As cEndpointReply
            Dim oReply As New cEndpointReply
            oReply.StatusCode = iStatus
            oReply.ContentType = "application/json"
            oReply.Body = Encoding.UTF8.GetBytes(m_Serializer.Serialize(oValue))
            Return oReply
        End Function

        Private Shared Function TextReply(ByVal iStatus As Integer, ByVal strText As String) As cEndpointReply
            Dim oReply As New cEndpointReply
            oReply.StatusCode = iStatus
            oReply.ContentType = "text/plain; charset=utf-8"
            oReply.Body = Encoding.UTF8.GetBytes(strText)
            Return oReply
        End Function

#End Region

    End Class

End Namespace
