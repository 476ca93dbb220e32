' Shows one cloud model as a clickable tile: its icon, with an optional caption below it.
' Construction sizes the tile, sets the caption and starts a background download of the model's
' base64 icon file from Dropbox. LoadImage decodes that text into a bitmap, and SafeInvoke assigns
' it on the UI thread. Clicks on the icon, the caption or the panel select the tile and re-raise
' the tile's own Click. A tile built from a Type alone can create its model later through
' InitializeModelInfo.
Imports System.IO
Imports System.ComponentModel
Imports System.Net
Public Class ctlButton

    Private mType As Type
    Private mObject As cCloudModelInfo
    Private mIndex As Integer
    Private mSelected As Boolean
    Private mShowCaption As Boolean
    Private mCaption As String

    Private Client As WebClient = New WebClient()
    Private DownloadReader As Stream = Nothing
    Private DownloadReadBuffer() As Byte = New Byte(4096 - 1) {}
    Private DownloadFileStream As FileStream = Nothing
    Private DownloadWriter As BinaryWriter = Nothing

    ''' <summary>
    ''' The icon download is started as the last step, so the image can arrive after the tile is
    ''' already in a layout. A height of 118 leaves room for the caption, and 72 is the icon-only
    ''' size.
    ''' </summary>
    Sub New(inObject As cCloudModelInfo, inIcon As String, inIndex As Integer, inShowCaption As Boolean)
        InitializeComponent()
        mShowCaption = inShowCaption
        mObject = inObject
        miIcon.SizeMode = PictureBoxSizeMode.Zoom
        mIndex = inIndex
        If mShowCaption Then
            ' A Nothing model gives an empty caption instead of an exception, and Me.Text trims it
            ' into miCaption through the Text override.
            mCaption = If(mObject?.ModelName, String.Empty)
            Me.Height = 118
            Me.Text = mCaption
        Else
            miIcon.Dock = DockStyle.Fill
            Me.Height = 72
        End If

        Me.Visible = True
        UpdateICON()

    End Sub


    ''' <summary>
    ''' The model may be Nothing, as ctlContainer passes it. The download started by the chained
    ''' constructor then throws on the model's path, and that error is only logged. Setting mType
    ''' after the download starts does no harm, because the download never reads it.
    ''' </summary>
    Sub New(inType As Type, inObject As cCloudModelInfo, inIcon As String, inIndex As Integer, inShowCaption As Boolean)
        Call Me.New(inObject, inIcon, inIndex, inShowCaption)
        mType = inType
    End Sub

    ''' <summary>
    ''' From a worker thread, this method calls itself through Invoke, which blocks until the call
    ''' is done and checks for disposal again on the UI thread. An ObjectDisposedException from a
    ''' tile disposed in between is swallowed, and any other exception goes back to the caller.
    ''' </summary>
    Private Sub SafeInvoke(action As Action)
        Try

            If Me.IsDisposed Then
                Return
            End If

            If Me.InvokeRequired Then

                Me.Invoke(New Action(Of Action)(AddressOf SafeInvoke), action)

            Else
                action.Invoke()
            End If
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Only a read that returned bytes leads to an image attempt. Decoding errors are logged at
    ''' Information level, and after such a read the tile is made visible on the UI thread either
    ''' way.
    ''' </summary>
    Private Sub DownloadReadCallback(result As IAsyncResult)
        Dim bytesRead As Integer = DownloadReader.EndRead(result)
        If (bytesRead > 0) Then

            Try
                Dim tempStream As MemoryStream = New MemoryStream(bytesRead)
                Dim base64 As String = New StreamReader(tempStream).ReadToEnd()
                miIcon.Image = LoadImage(base64)
            Catch ex As Exception
                xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.Information, Nothing, False)
            End Try

            If Me.InvokeRequired Then
                Me.Invoke(New Action(Sub()
                                         Me.Visible = True
                                     End Sub))
            Else
                Me.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The event args are cast to DownloadDataCompletedEventArgs, which fits
    ''' WebClient.DownloadDataCompleted. The bytes are read as text and then base64-decoded. After a
    ''' download error no image is set, but the tile is still made visible.
    ''' </summary>
    Private Sub FileDownloadCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)

        Try
            If e.Error Is Nothing Then
                Dim byteArray As Byte() = DirectCast(e, System.Net.DownloadDataCompletedEventArgs).Result
                Dim tempStream As MemoryStream = New MemoryStream(byteArray, 0, byteArray.Length)
                Dim base64 As String = New StreamReader(tempStream).ReadToEnd
                miIcon.Image = LoadImage(base64)
            End If
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.Information, Nothing, False)
        End Try

        If Me.InvokeRequired Then
            Me.Invoke(New Action(Sub()
                                     Me.Visible = True
                                 End Sub))
        Else
            Me.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Text that is not valid base64 throws a FormatException, and a decoded image that is not a
    ''' Bitmap fails the DirectCast. Every caller catches these errors and logs them.
    ''' </summary>
    Public Function LoadImage(inBase64String As String) As Image
        Dim byteArray As Byte() = Convert.FromBase64String(inBase64String)
        Dim tempStream As MemoryStream = New MemoryStream(byteArray, 0, byteArray.Length)
        ' The stream wraps the same array, so this write copies the bytes onto themselves and
        ' leaves Position at the end, which is why Position is reset next.
        tempStream.Write(byteArray, 0, byteArray.Length)
        tempStream.Position = 0
        ' The stream is left open because GDI+ keeps reading from it for the lifetime of an image
        ' loaded from a stream.
        Dim loadedImage As Image = Image.FromStream(tempStream, True)
        DirectCast(loadedImage, Bitmap).MakeTransparent()

        Return loadedImage
    End Function

    Property ModelInfo() As cCloudModelInfo
        Get
            Return mObject
        End Get
        Set(value As cCloudModelInfo)
            mObject = value
        End Set
    End Property

    ''' <summary>
    ''' The color goes to panContainer, so the Selected highlight colors the inner panel and not the
    ''' control's own background.
    ''' </summary>
    Overrides Property BackColor() As Color
        Get
            Return panContainer.BackColor
        End Get
        Set(value As Color)
            panContainer.BackColor = value
        End Set
    End Property

    Overrides Property Text() As String
        Get
            Return miCaption.Text
        End Get
        Set(value As String)
            ' A Nothing value throws from Trim.
            miCaption.Text = value.Trim
        End Set
    End Property

    Overrides Property BackgroundImage() As Image
        Get
            Return miIcon.Image
        End Get
        Set(value As Image)
            miIcon.Image = value
        End Set
    End Property

    ''' <summary>
    ''' The index is fixed at construction from the container's counter and is not renumbered when
    ''' other tiles are removed.
    ''' </summary>
    ReadOnly Property Index() As Integer
        Get
            Return mIndex
        End Get
    End Property

    Public Property ShowCaption() As Boolean
        Get
            Return mShowCaption
        End Get
        Set(Value As Boolean)

            mShowCaption = Value
            If mShowCaption Then
                Me.Height = 118
            Else
                Me.Height = 72
            End If

        End Set
    End Property

    ''' <summary>
    ''' The model type needs a public parameterless constructor and must derive from
    ''' cCloudModelInfo, or this call throws. When the tile has no type, the method returns False
    ''' and mObject is left unchanged.
    ''' </summary>
    Function InitializeModelInfo() As Boolean
        If mType Is Nothing Then
            Return False
        Else
            mObject = DirectCast(Activator.CreateInstance(mType), cCloudModelInfo)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Selected is set first, and then OnClick with Nothing args raises the tile's own Click, which
    ''' ctlContainer.ButtonClick handles.
    ''' </summary>
    Private Sub miCaption_Click(sender As Object, e As EventArgs) Handles miCaption.Click,
                                                                           miIcon.Click,
                                                                           panContainer.Click
        Selected = True
        Call Me.OnClick(Nothing)
    End Sub

    Public Property Selected() As Boolean
        Get
            Return mSelected
        End Get
        Set(Value As Boolean)
            mSelected = Value
            If Value Then
                BackColor = ColorTranslator.FromHtml("#CCE8FF")
            Else
                BackColor = Color.White
            End If
        End Set
    End Property

    Private Sub miIcon_MouseEnter(sender As Object, e As EventArgs) Handles miIcon.MouseEnter
        ' Example: a 118-pixel tile gives CInt(141.6) = 142, and minus 30 puts the tooltip at y =
        ' 112 below the icon. A 72-pixel tile gives 86 - 30 = 56.
        Dim pt As Point = New Point(0, CInt(Me.Height * 1.2))
        tipMain.Show(mCaption, miIcon, pt.X, pt.Y - 30)
    End Sub

    Private Sub miIcon_MouseLeave(sender As Object, e As EventArgs) Handles miIcon.MouseLeave
        tipMain.Hide(miIcon)
    End Sub

    Private Sub UpdateICON()
        Try
            ' DownloadFile is an Async Sub, so the Task ends at its first Await and carries none
            ' of its errors. This Catch only sees a failure to start the task.
            Dim job As Task = New Task(AddressOf DownloadFile)
            job.Start()
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
        End Try
    End Sub

    Private Async Sub DownloadFile()

        ' The model is read once, so a later change to ModelInfo does not affect this download.
        Dim cloudModel As cCloudModelInfo = mObject
        Try
            ' The service is looked up for whichever cloud is selected at the moment the download
            ' runs.
            Dim service As cAvailableCloudService = cCommon.GetConfiguredService(xAppViewer.SelectedCloud)
            Dim dbx As New Dropbox.Api.DropboxClient(service.CliendToken)
            ' For example, ModelPath "/proj" and ModelName "Beam" give
            ' "/proj/Structural/Beam.b64".
            Dim path As String = $"{cloudModel.ModelPath}/Structural/{cloudModel.ModelName}.b64"
            Dim response = Await dbx.Files.DownloadAsync(path)

            Dim Base64string As String = Await response.GetContentAsStringAsync()

            ' Errors from LoadImage are rethrown out of SafeInvoke and logged by the Catch below.
            SafeInvoke(Sub() miIcon.Image = LoadImage(Base64string))
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
        End Try
    End Sub

End Class
