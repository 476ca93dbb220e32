' Stores a model's structural data, analysis results and images as files under
' xAppViewer.TempPath, and reads some of them back. Objects are first turned into JSON by
' cCommon.ConvertToJson. Result sets and the model JSON are then GZip-compressed and
' Base64-encoded by CompressData, while load cases, load combinations, mode numbers and model
' stats stay plain JSON. Every path comes from the shared folder helpers, which create
' "<TempPath>\<modelId>\Results\", its per-load-case subfolders and
' "<TempPath>\<modelId>\Structural\" when they are missing, so saves and reads can run in any
' order. Readers return the stored text unchanged, compressed or not, and two of the three return
' an empty string for a missing file.
Imports System.IO
Imports System.Web.Script.Serialization
Imports System.IO.Compression
Imports System.Text

Public Class cResultsIO

    ''' <summary>
    ''' Writes plain, uncompressed JSON to Results\LoadCombo.txt and replaces any earlier file.
    ''' </summary>
    Public Sub SaveLoadCombo(inUserId As String, inModelId As String, inLoadCombo As List(Of String))
        Dim loadComboToJson As String = cCommon.ConvertToJson(inLoadCombo)

        'Save to file
        System.IO.File.WriteAllText(cResultsIO.GetModelResultlsDir(inUserId, inModelId) & "LoadCombo.txt", loadComboToJson)

    End Sub

    ''' <summary>
    ''' Writes plain JSON to Results\LoadCases.txt, the file that GetLoadCases reads back.
    ''' </summary>
    Public Sub SaveLoadCases(inUserId As String, inModelId As String, inObj As Object)
        Dim loadCaseToJson As String = cCommon.ConvertToJson(inObj)

        'Save to file
        System.IO.File.WriteAllText(cResultsIO.GetModelResultlsDir(inUserId, inModelId) & "LoadCases.txt", loadCaseToJson)

    End Sub
    ''' <summary>
    ''' Returns an empty string when the load cases were never saved. Building the path creates the
    ''' Results folder as a side effect.
    ''' </summary>
    Public Function GetLoadCases(inUserId As String, inModelId As String) As String
        Dim varLoadCases As String = String.Empty
        Dim loadCasesFilePath As String = cResultsIO.GetModelResultlsDir(inUserId, inModelId) & "LoadCases.txt"
        If System.IO.File.Exists(loadCasesFilePath) Then
            'Read Json results file
            varLoadCases = System.IO.File.ReadAllText(loadCasesFilePath)
        End If
        Return varLoadCases

    End Function
    ''' <summary>
    ''' Has no existence check, so a missing model file throws. The text comes back still compressed
    ''' and Base64-encoded, as the model saver below writes it.
    ''' </summary>
    Public Function GetETABSModel(inUserId As String, inModelId As String) As String
        'Read Json results file
        Return System.IO.File.ReadAllText(cResultsIO.GetModelJsonDir(inUserId, inModelId) & "\" & inModelId & ".txt")
    End Function

    ''' <summary>
    ''' ResultsSummary is read from the Results folder and every other type from the load case
    ''' subfolder. For example, ResultsSummary maps to
    ''' "&lt;TempPath&gt;\&lt;modelId&gt;\Results\ResultsSummary.txt", and any other member maps to
    ''' "Results\&lt;inLoadCase&gt;\&lt;MemberName&gt;.txt".
    ''' </summary>
    Public Function GetAnalysisResults(inUserId As String, inModelId As String, inLoadCase As String, resultType As eResultType) As String
        Dim analysisResults As String = String.Empty
        Dim resultFilePath As String = String.Empty
        If resultType = eResultType.ResultsSummary Then
            resultFilePath = cResultsIO.GetModelResultlsDir(inUserId, inModelId)
        Else
            resultFilePath = cResultsIO.GetModelResultlsDirForLoadCase(inUserId, inModelId, inLoadCase)
        End If
        ' The file name is the enum member's name, so renaming a member changes which file is
        ' looked up.
        resultFilePath += System.Enum.GetName(GetType(eResultType), resultType) + ".txt"

        If System.IO.File.Exists(resultFilePath) Then
            'Read Json results file
            analysisResults = System.IO.File.ReadAllText(resultFilePath)
        End If

        Return analysisResults
    End Function

    ''' <summary>
    ''' Writes the same way as SaveResults: compressed JSON in
    ''' Results\&lt;inLoadCase&gt;\&lt;inResultName&gt;.txt.
    ''' </summary>
    Public Sub SaveForcesResults(inUserId As String, inModelId As String, inResultName As String, inLoadCase As String, obj As Object)
        Dim resultsToJson As String = cCommon.ConvertToJson(obj)

        'Save to file
        System.IO.File.WriteAllText(cResultsIO.GetModelResultlsDirForLoadCase(inUserId, inModelId, inLoadCase) & inResultName & ".txt", CompressData(resultsToJson))
    End Sub
    Public Sub SaveResults(inUserId As String, inModelId As String, inResultName As String, inLoadCase As String, obj As Object)
        Dim resultsToJson As String = cCommon.ConvertToJson(obj)

        'Save to file
        System.IO.File.WriteAllText(cResultsIO.GetModelResultlsDirForLoadCase(inUserId, inModelId, inLoadCase) & inResultName & ".txt", CompressData(resultsToJson))
    End Sub
    ''' <summary>
    ''' Writes to the Results folder itself. A summary saved as "ResultsSummary" is therefore what
    ''' GetAnalysisResults finds for eResultType.ResultsSummary.
    ''' </summary>
    Public Sub SaveResultsSummary(inUserId As String, inModelId As String, inResultName As String, obj As Object)
        Dim resultsToJson As String = cCommon.ConvertToJson(obj)

        'Save to file
        System.IO.File.WriteAllText(cResultsIO.GetModelResultlsDir(inUserId, inModelId) & inResultName & ".txt", CompressData(resultsToJson))
    End Sub


    ''' <summary>
    ''' Strips certain default-valued entries from the JSON text before compressing it, which
    ''' shrinks the stored file.
    ''' </summary>
    Public Sub SaveETABSModel(inUserId As String, inModelId As String, obj As Object)


        Dim resultsToJson As String = cCommon.ConvertToJson(obj)
        ' Chr(34) is a double quote, so the pattern is the literal text "O1":[0,0,0], with its
        ' trailing comma. For example, {"O1":[0,0,0],"X":1} becomes {"X":1}, but an entry that is
        ' last in its object has no comma and stays. The "O2", "A":0 and "CP":10 patterns below
        ' work the same way.
        Dim strRemoveSubstr As String = String.Format("{0}O1{0}:[0,0,0],", Chr(34))
        resultsToJson = resultsToJson.Replace(strRemoveSubstr, "")

        strRemoveSubstr = String.Format("{0}O2{0}:[0,0,0],", Chr(34))
        resultsToJson = resultsToJson.Replace(strRemoveSubstr, String.Empty)

        strRemoveSubstr = String.Format("{0}A{0}:0,", Chr(34))
        resultsToJson = resultsToJson.Replace(strRemoveSubstr, "")

        strRemoveSubstr = String.Format("{0}CP{0}:10,", Chr(34))
        resultsToJson = resultsToJson.Replace(strRemoveSubstr, String.Empty)

        'Save JSon file to file
        System.IO.File.WriteAllText(cResultsIO.GetModelJsonDir(inUserId, inModelId) & "\" & inModelId & ".txt", CompressData(resultsToJson))
    End Sub
    ''' <summary>
    ''' Model stats are written as plain JSON to Structural\&lt;modelId&gt;info.txt, not compressed.
    ''' </summary>
    Public Sub SaveETABSModelStats(inUserId As String, inModelId As String, obj As Object)
        Dim resultsToJson As String = cCommon.ConvertToJson(obj)

        'Save to file
        System.IO.File.WriteAllText(cResultsIO.GetModelJsonDir(inUserId, inModelId) & "\" & inModelId & "info.txt", resultsToJson)
    End Sub
    ''' <summary>
    ''' Any exception is caught and ignored, so the caller gets no sign of a failed save.
    ''' </summary>
    Public Sub SaveImage(inUserId As String, inModelId As String, img As Bitmap)
        Try
            Dim imageFilePath As String = cResultsIO.GetModelJsonDir(inUserId, inModelId)
            imageFilePath = imageFilePath & "\" & inModelId & ".bmp"
            img.Save(imageFilePath)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Encodes the image bytes as Base64 text in Structural\&lt;modelId&gt;.b64. Failures are
    ''' swallowed as in SaveImage.
    ''' </summary>
    Public Sub SaveImageBase64(inUserId As String, inModelId As String, img As Bitmap)
        Try
            Dim modelBase64FilePath As String = cResultsIO.GetModelJsonDir(inUserId, inModelId)
            modelBase64FilePath = modelBase64FilePath & "\" & inModelId & ".b64"

            Dim strBase64 As String
            ' The Using block disposes the caller's bitmap, so img must not be used after this
            ' call.
            Using image As Image = img
                Using m As MemoryStream = New MemoryStream()
                    ' A bitmap drawn in memory has no encoder of its own, so it is saved as PNG.
                    image.Save(m, If(image.RawFormat.Equals(Imaging.ImageFormat.MemoryBmp), Imaging.ImageFormat.Png, image.RawFormat))
                    Dim imageBytes As Byte() = m.ToArray()

                    ' Convert byte[] to Base64 String
                    strBase64 = Convert.ToBase64String(imageBytes)

                End Using
            End Using
            'Save file
            System.IO.File.WriteAllText(modelBase64FilePath, strBase64)

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Format slot {0} is not used, so modelId "M7" gives TempPath &amp; "\M7\M7.edb". Path.Combine
    ''' with a single argument returns that string as it is. Unlike the folder helpers, this does
    ''' not create the directory.
    ''' </summary>
    Public Shared Function GetModelPath(inUserId As String, inModelId As String) As String
        Return System.IO.Path.Combine((xAppViewer.TempPath + String.Format("\{1}\{1}.edb", inUserId, inModelId)))
    End Function

    ''' <summary>
    ''' The returned path ends in a backslash, so callers append a file name directly.
    ''' CreateDirectory also creates the Results and model folders if they are missing.
    ''' </summary>
    Public Shared Function GetModelResultlsDirForLoadCase(inUserId As String, inModelId As String, inLoadCase As String) As String
        Dim strResultsPath As String = System.IO.Path.Combine(xAppViewer.TempPath + String.Format("\{1}\Results\{2}\", inUserId, inModelId, inLoadCase))
        If Not System.IO.Directory.Exists(strResultsPath) Then
            System.IO.Directory.CreateDirectory(strResultsPath)
        End If
        Return strResultsPath
    End Function
    Private Shared Function GetModelResultlsDir(inUserId As String, inModelId As String) As String
        Dim strResultsPath As String = System.IO.Path.Combine(xAppViewer.TempPath + String.Format("\{1}\Results\", inUserId, inModelId))
        If Not System.IO.Directory.Exists(strResultsPath) Then
            System.IO.Directory.CreateDirectory(strResultsPath)
        End If
        Return strResultsPath
    End Function
    ''' <summary>
    ''' Writes the mode numbers as plain JSON to Modes.txt in the load case folder.
    ''' </summary>
    Public Sub SaveModeSahpeNumers(inUserId As String, inModelId As String, inLoadCase As String, inModeNumbers As List(Of String))
        Dim modeNumbersJson As String = cCommon.ConvertToJson(inModeNumbers)

        System.IO.File.WriteAllText(cResultsIO.GetModelResultlsDirForLoadCase(inUserId, inModelId, inLoadCase) & "Modes.txt", modeNumbersJson)
    End Sub
    Private Shared Function GetModelJsonDir(inUserId As String, inModelId As String) As String
        Dim strResultsPath As String = System.IO.Path.Combine(xAppViewer.TempPath + String.Format("\{1}\Structural\", inUserId, inModelId))
        If Not System.IO.Directory.Exists(strResultsPath) Then
            System.IO.Directory.CreateDirectory(strResultsPath)
        End If
        Return strResultsPath
    End Function
    ''' <summary>
    ''' Recursively removes the whole model folder, including Results and Structural. A missing
    ''' folder does nothing, and failures are logged through xAppViewer.HandleException rather than
    ''' thrown.
    ''' </summary>
    Public Shared Sub DeletePreviouslyUploadedModel(inModelId As String)
        Dim strResultsPath As String = System.IO.Path.Combine(xAppViewer.TempPath + String.Format("\{0}", inModelId))
        Try
            If Directory.Exists(strResultsPath) Then
                System.IO.Directory.Delete(strResultsPath, True)
            End If

        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
        End Try

    End Sub
    ''' <summary>
    ''' Produces UTF-8 bytes, then GZip, then Base64, so a reader must undo these steps in reverse
    ''' order.
    ''' </summary>
    Private Shared Function CompressData(contents As String) As String
        Using result = New MemoryStream()
            Using compressionStream = New GZipStream(result, CompressionMode.Compress)
                Using stream = New MemoryStream(Encoding.UTF8.GetBytes(contents))
                    stream.CopyTo(compressionStream)
                End Using
            End Using
            ' ToArray runs only after the GZipStream is disposed, which flushes the GZip footer;
            ' reading earlier would give truncated data. ToArray still works even though that
            ' disposal closed result.
            contents = Convert.ToBase64String(result.ToArray())
        End Using
        Return contents
    End Function

    ''' <summary>
    ''' Closes a JSON array written in batches, each batch followed by a comma unless it was the
    ''' last. When the last frame gave no rows, inPending still holds the rows after the final
    ''' comma; they are written now, or, with none, that comma is dropped.
    ''' </summary>
    Public Shared Sub CloseJsonArray(filePath As String, inPending As IList)
        ' Serialising the list gives "[...]"; removing the brackets leaves just the
        ' comma-separated rows. For example, two rows give {"a":1},{"a":2}, and an empty list
        ' gives "".
        Dim rows As String = cCommon.ConvertToJson(inPending).Replace("[", "").Replace("]", "")
        ' The file must already exist and hold at least one byte, because seeking one byte back
        ' from the end of an empty file throws.
        Using stream As New FileStream(filePath, FileMode.Open, FileAccess.ReadWrite)
            stream.Seek(-1, SeekOrigin.End)
            ' AndAlso means the last byte is read only when there are no rows. Then a file ending
            ' "[{..}," becomes "[{..}" before the "]" is appended.
            If rows = "" AndAlso stream.ReadByte() = AscW(","c) Then stream.SetLength(stream.Length - 1)
        End Using
        ' Appends the pending rows and the closing bracket, so "[{..}," plus one pending row
        ' becomes "[{..},{..}]".
        My.Computer.FileSystem.WriteAllText(filePath, rows & "]", True)
    End Sub

    ''' <summary>
    ''' Writes a compressed copy with a .gz extension next to the source file. Reading or writing
    ''' errors propagate; only the delete and rename step is caught and logged.
    ''' </summary>
    Public Shared Sub CompressFile(filePath As String, Optional deleteSource As Boolean = True, Optional extension As String = "")
        'Compress File Data
        Dim contents As String = System.IO.File.ReadAllText(filePath)
        Using result = New MemoryStream()
            Using compressionStream = New GZipStream(result, CompressionMode.Compress)
                Using stream = New MemoryStream(Encoding.UTF8.GetBytes(contents))
                    stream.CopyTo(compressionStream)
                End Using
            End Using
            contents = Convert.ToBase64String(result.ToArray())
        End Using

        'Save Compressed Object
        Dim strFilePath As String = System.IO.Path.GetDirectoryName(filePath) & "\" & System.IO.Path.GetFileNameWithoutExtension(filePath) & ".gz"
        System.IO.File.WriteAllText(strFilePath, contents)

        'Delete Source File
        'Rename Source file
        If deleteSource Then
            Try
                System.IO.File.Delete(filePath)
                ' The extension is only applied when the source is deleted. For example,
                ' "C:\r\F.txt" with ".txt" becomes "C:\r\F.gz", is renamed to "C:\r\F.txt", and so
                ' replaces the original in place. Without the leading dot, "txt" would give
                ' "Ftxt".
                If Not String.IsNullOrEmpty(extension) Then
                    Dim strNewFileName As String = System.IO.Path.GetFileNameWithoutExtension(strFilePath) & extension
                    My.Computer.FileSystem.RenameFile(strFilePath, strNewFileName)
                End If
            Catch ex As Exception
                xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Writes one record: the name length as 4 bytes, each char as 2 bytes, the content length as 4
    ''' bytes, then the content. All values use BitConverter's machine byte order. For example, the
    ''' name "a\b.txt" takes 4 + 14 bytes before the content.
    ''' </summary>
    Private Shared Sub CompressFile(sDir As String, sRelativePath As String, zipStream As GZipStream)
        'Compress file name
        Dim chars As Char() = sRelativePath.ToCharArray()
        zipStream.Write(BitConverter.GetBytes(chars.Length), 0, 4)
        For Each c As Char In chars
            zipStream.Write(BitConverter.GetBytes(c), 0, 2)
        Next

        'Compress file content
        Dim bytes As Byte() = File.ReadAllBytes(Path.Combine(sDir, sRelativePath))
        zipStream.Write(BitConverter.GetBytes(bytes.Length), 0, 4)
        zipStream.Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>
    ''' Records are concatenated with no file count, so the end of the stream marks the last record,
    ''' and an empty folder yields an archive with no records.
    ''' </summary>
    Private Shared Sub CompressDirectory(sInDir As String, sOutFile As String)
        Dim sFiles As String() = Directory.GetFiles(sInDir, "*.*", SearchOption.AllDirectories)
        ' Skips the separator after the root. "C:\m" (length 4) and "C:\m\" both give 5, so
        ' "C:\m\r\x.txt" becomes "r\x.txt".
        Dim iDirLen As Integer = If(sInDir(sInDir.Length - 1) = Path.DirectorySeparatorChar, sInDir.Length, sInDir.Length + 1)

        Using outFile As FileStream = New FileStream(sOutFile, FileMode.Create, FileAccess.Write, FileShare.None)
            Using zipStream As GZipStream = New GZipStream(outFile, CompressionMode.Compress)
                For Each sFilePath As String In sFiles
                    Dim sRelativePath As String = sFilePath.Substring(iDirLen)
                    CompressFile(sInDir, sRelativePath, zipStream)
                Next
            End Using
        End Using
    End Sub
End Class
