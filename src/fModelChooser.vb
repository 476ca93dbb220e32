' Lists the folders in a Dropbox location as models, shows them either as date-grouped containers
' or as a one-column grid, and uploads or deletes model folders. Startup runs Load, then
' Initialize, then CheckDropboxAccessToken, then UpdateDropboxList; each cDropboxManager call
' reports back through an event handler here, which refreshes the shared xAppViewer.UploadedModels
' and redraws the view. The selected model lives in m_SelectedModel, which the view handlers set
' and the delete command reads. Uploads go from StartProcessing to UploadModel, then Upload and
' GetAllFiles, which fill Files, and finally to one UploadFile call per entry. Option Compare Text
' makes every "=" string test here case-insensitive, such as the ".tag" and toolbar Tag checks.
Option Compare Text

Imports System.IO
Imports Dropbox.Api
Imports Nemiro.OAuth
Imports System.ComponentModel

Public Class fModelChooser

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private WithEvents Subscriber As New cEventsPublisher
    ''' <summary>
    ''' Set only by UpdateViewList, so it stays Nothing until the list view has been built once;
    ''' tGrdView_SelectionChanged checks for that.
    ''' </summary>
    Private tGrdView As DataGridView

    Private Sub fModelChooser_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        tsbChangeView.Tag = "grid"
        Initialize()
        ' The shared publisher must exist before the AddHandler lines below, because they read its
        ' events.
        If xAppViewer.EventsPublisher Is Nothing Then
            xAppViewer.EventsPublisher = New cEventsPublisher
        End If
        AddHandler xAppViewer.EventsPublisher.ReportProgress, AddressOf ReceiveLogMessage
        AddHandler xAppViewer.EventsPublisher.ReportCloudConnection, AddressOf ColudConnectionStatus
        ' This overrides the "grid" set above, so the first click on tsbChangeView takes the
        ' "list" branch and builds the DataGridView list.
        tsbChangeView.Tag = "list"
        ' An empty or whitespace-only saved user name shows as "...".
        If Not String.IsNullOrWhiteSpace(My.Settings.UserName) Then
            tsbMore.Text = My.Settings.UserName
        Else
            tsbMore.Text = "..."
        End If

    End Sub

    'Initializes the form
    Private Sub Initialize()
        Me.Text = xAppViewer.ApplicationName
        CurrentPath = xAppViewer.CloudStorageDirectory
        tsbExit.Padding = New Padding(0, 0, 0, 0)
        m_SelectedModel = Nothing
        tsMain.Enabled = True
        tsbChangeView.Image = My.Resources.Resources.ListView32x32
        ' The cloud is forced to Dropbox before the configured service is looked up, so later
        ' checks of SelectedCloud only ever match the Dropbox case.
        xAppViewer.SelectedCloud = eCloudStorage.Dropbox
        m_Service = cCommon.GetConfiguredService(xAppViewer.SelectedCloud)
        ' Without a service and a non-empty token the form cannot list anything, so saved
        ' credentials are wiped and the application exits.
        If m_Service IsNot Nothing AndAlso Not String.IsNullOrEmpty(m_Service.CliendToken) Then
            CheckDropboxAccessToken()
        Else
            My.Settings.UserName = String.Empty
            My.Settings.Password = String.Empty
            My.Settings.Save()
            cCommon.ShowMessage("Dropbox is not configured with your ZENLELIX Cloud account. Visit ZenleLix Cloud (https://cloud.vendor.example/) and configure your account to continue.", xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        End If
    End Sub

#Region "Process Model"

    ''' <summary>
    ''' Switches to REMOTE mode and starts a download; the result comes back through
    ''' RequestCompleted instead of a return value.
    ''' </summary>
    Private Sub ProcessModel(command As cCommand)
        xAppViewer.ApplicationMode = eAppMode.REMOTE
        UpdateStaus("Request received to process model", True)
        Dim dropboxManager As New cDropboxManager()
        AddHandler dropboxManager.RequestCompleted, AddressOf RequestCompleted
        xAppViewer.Logger.WriteLog("Downloading model...", eLogType.Info, True, True)
        dropboxManager.DownloadFileFromDropbox(command.ModelURL)
    End Sub

    ''' <summary>
    ''' On success the downloaded path is stored before the upload button is clicked, so
    ''' StartProcessing finds an existing file in ModelNameAndPath and skips the open dialog.
    ''' Me.Invoke runs the click on the form's thread.
    ''' </summary>
    Public Sub RequestCompleted(status As Boolean, filePath As String)
        If status Then
            xAppViewer.Logger.WriteLog("Model Downloaded...", eLogType.Info, True, True)
            xAppViewer.ModelNameAndPath = filePath
            Me.Invoke(Sub() tsbUploadModel.PerformClick())
        Else
            xAppViewer.Logger.WriteLog("Failed to downloaded model...", eLogType.Info, True, True)
        End If
    End Sub

#End Region

#Region "Dropbox Methods"

    Private m_Service As cAvailableCloudService
    ''' <summary>
    ''' Reset to False by Upload before any file is sent; the first successful UploadFile_Result
    ''' sets it and refreshes the list, so later results in the same batch do not refresh again.
    ''' </summary>
    Private m_FolderUploaded As Boolean = False
    ''' <summary>
    ''' The Dropbox folder that UpdateDropboxList lists; Initialize sets it from
    ''' CloudStorageDirectory.
    ''' </summary>
    Public Property CurrentPath As String = ""

    ''' <summary>
    ''' Maps each local path to its Dropbox path; Upload replaces it with a new dictionary on each
    ''' call and GetAllFiles fills it.
    ''' </summary>
    Public Property Files As Dictionary(Of String, String)
        Get
            Return m_Files
        End Get
        Protected Set(value As Dictionary(Of String, String))
            m_Files = value
        End Set
    End Property

    Private m_Files As Dictionary(Of String, String)
    ''' <summary>
    ''' Holds how many entries the last Upload queued.
    ''' </summary>
    Private m_FileCount As Integer = 0
    ''' <summary>
    ''' Set by grid row selection or container selection, cleared by Initialize and by every view
    ''' switch, and read by the delete command.
    ''' </summary>
    Private m_SelectedModel As cCloudModelInfo

    ''' <summary>
    ''' The Begin/End pair is called back to back, so EndGetCurrentAccount blocks until Dropbox
    ''' answers. Only a successful account fetch leads on to listing the folder.
    ''' </summary>
    Private Sub CheckDropboxAccessToken()
        Try
            Dim client = New Dropbox.Api.DropboxClient(m_Service.CliendToken)
            Dim userResult As IAsyncResult = client.Users.BeginGetCurrentAccount(Nothing, Nothing)
            Dim currentAccount As Dropbox.Api.Users.Account = client.Users.EndGetCurrentAccount(userResult)
            Dim accountId = currentAccount.AccountId
            xAppViewer.SelectedCloud = eCloudStorage.Dropbox
            UpdateStaus(xMessages.ConnectedDropBox, False)
            UpdateDropboxList()
        Catch ex As AuthException
            UpdateStaus("", False)
            cCommon.ShowMessage("Invalid Dropbox credentials. Visit ZenleLix Cloud (https://cloud.vendor.example/) and reconfigure your Dropbox account to continue. Application will exit now.", xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            My.Settings.UserName = String.Empty
            My.Settings.Password = String.Empty
            My.Settings.Save()
            Application.Exit()
        Catch ex As Exception
            UpdateStaus("", False)
            If ex.InnerException IsNot Nothing AndAlso ex.InnerException.GetType() = GetType(AuthException) Then
                cCommon.ShowMessage("Invalid Dropbox credentials. Visit ZenleLix Cloud (https://cloud.vendor.example/) and reconfigure your Dropbox account to continue. Application will exit now.", xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                cCommon.ShowMessage(xMessages.ErrorConnectingDropBox, xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            My.Settings.UserName = String.Empty
            My.Settings.Password = String.Empty
            My.Settings.Save()
            Application.Exit()
        End Try
    End Sub

    ''' <summary>
    ''' A new manager is created for each request, so handlers never pile up on a shared instance;
    ''' the answer arrives through UpdatedDropboxFiles.
    ''' </summary>
    Public Sub UpdateDropboxList()
        Dim dropboxManager As New cDropboxManager()
        AddHandler dropboxManager.UpdatedDropboxFiles, AddressOf UpdateList_Result
        dropboxManager.GetDropboxFiles(CurrentPath, m_Service.CliendToken)
    End Sub

    ''' <summary>
    ''' The event may be raised off the UI thread, so the method re-enters itself through Invoke
    ''' before touching controls.
    ''' </summary>
    Private Sub UpdateList_Result(result As RequestResult)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of RequestResult)(AddressOf UpdateList_Result), New Object() {result})
        Else
            ' The shared model list and the flow panel are emptied before the status is checked,
            ' so a failed response leaves them empty.
            xAppViewer.UploadedModels.Clear()
            FlowLayoutPanel1.Controls.Clear()
            If result.StatusCode = 200 Then
                ' Enumerable sorts are stable, so after the second sort entries whose "folder"
                ' value is true come first, and each group keeps the name order from the first
                ' sort.
                Dim filesObj = result("entries").OrderBy(Function(itm) Path.GetFileName(itm("path_display").ToString)).OrderByDescending(Function(itm) Convert.ToBoolean(itm("folder")))
                Dim modelList As New List(Of cCloudModelInfo)
                For Each item As UniValue In filesObj
                    ' Only folder entries become models; plain files are skipped. Each refresh
                    ' assigns new GUIDs and sets DateModified to today, so in grid view every
                    ' model falls into the today group.
                    If item(".tag") = "folder" Then
                        Dim info As New cCloudModelInfo
                        info.ModelID = Guid.NewGuid.ToString
                        info.ModelName = item("name").ToString
                        info.ModelPath = item("path_display").ToString
                        info.DateModified = Date.Today
                        modelList.Add(info)
                        xAppViewer.UploadedModels.Add(info)
                    End If
                Next
                ' With no folders found, no view is built and the cleared panel stays empty.
                If modelList.Count > 0 Then
                    UpdateView()
                End If
                If Not String.IsNullOrEmpty(CurrentPath) Then
                    Dim lvi As New ListViewItem
                    lvi.ImageKey = "folder"
                    lvi.SubItems.Add("..")
                End If
                UpdateStaus("", False)
            ElseIf result.StatusCode = 403 AndAlso result.HasValue Then
                If result.ContainsKey("user_error") Then
                    cCommon.ShowMessage(String.Format("{0}. {1}", xMessages.ErrorConnectingDropBox, result("user_error").ToString()), xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    cCommon.ShowMessage(xMessages.ErrorConnectingDropBox, xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                UpdateStaus(xMessages.ErrorConnectingDropBox, False)
            ElseIf result.StatusCode = 404 Then
                UpdateStaus(xMessages.NoModelFound, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits the models into four disjoint buckets: today, earlier this week, the rest of this
    ''' year, and older. Each bucket's IDs are removed from inModelList before the next filter, so a
    ''' model appears only once. The list is re-sorted into a new List first, so RemoveAll never
    ''' changes the caller's UploadedModels.
    ''' </summary>
    Private Sub UpdateViewGrid(inModelList As List(Of cCloudModelInfo))
        Dim dt As Date = Date.Now
        Dim currentYear = Date.Now.Year
        Dim fromDate As Date = New Date(currentYear, 1, 1)
        Dim toDate As Date = New Date(currentYear, 12, 31)
        inModelList = inModelList.OrderByDescending(Function(p As cCloudModelInfo) p.DateModified).ToList
        FlowLayoutPanel1.Controls.Clear()
        ' Takes out what the list view put in the table and puts the flow panel back at cell 0,0.
        For Each ctrl As Control In TableLayoutPanel1.Controls
            If ctrl.GetType IsNot GetType(ToolStrip) Then
                TableLayoutPanel1.Controls.Remove(ctrl)
            End If
        Next
        TableLayoutPanel1.Controls.Add(FlowLayoutPanel1, 0, 0)
        Dim TodaysList As List(Of cCloudModelInfo) = inModelList.FindAll(Function(p As cCloudModelInfo) p.DateModified.Date.Equals(Date.Today.Date))
        inModelList.RemoveAll(Function(e As cCloudModelInfo)
                                  Return TodaysList.Exists(Function(f As cCloudModelInfo) f.ModelID = e.ModelID)
                              End Function)
        ' DayOfWeek counts from Sunday = 0, so this is the latest Sunday. On a Wednesday it is
        ' three days back; because the test below is strict, Monday and Tuesday land in this week
        ' while Sunday itself drops into the year bucket.
        Dim dtWeekFrom As Date = Date.Today.AddDays(-1 * Date.Today.DayOfWeek)
        'Find models modified on currnt week
        Dim ThisWeekList As List(Of cCloudModelInfo) = inModelList.FindAll(Function(x As cCloudModelInfo) (x.DateModified.Date < Date.Today.Date AndAlso x.DateModified.Date > dtWeekFrom))
        inModelList.RemoveAll(Function(e As cCloudModelInfo)
                                  Return ThisWeekList.Exists(Function(f As cCloudModelInfo) f.ModelID = e.ModelID)
                              End Function)

        ' Covers 1 January to 31 December of the current year, including dates later than today,
        ' once today's and this week's models are gone.
        Dim CurrentYearList As List(Of cCloudModelInfo) = inModelList.FindAll(Function(x As cCloudModelInfo) (x.DateModified.Date >= fromDate And x.DateModified.Date <= toDate))
        inModelList.RemoveAll(Function(e As cCloudModelInfo)
                                  Return CurrentYearList.Exists(Function(f As cCloudModelInfo) f.ModelID = e.ModelID)
                              End Function)

        ' Every bucket gets its own container wired to Container_ObjectSelected; a group box is
        ' added only when the bucket has models.
        Dim todayContainer As New ctlContainer
        AddHandler todayContainer.ObjectSelected, AddressOf Me.Container_ObjectSelected
        'Today
        If TodaysList.Count > 0 Then
            Dim grp As New GroupBox
            grp.Width = FlowLayoutPanel1.Width
            grp.Height = todayContainer.Height
            grp.Text = String.Format("Total Models ({0})", TodaysList.Count)
            ' Me.Invoke runs the delegate on the form's thread and waits for it to finish before
            ' returning.
            Me.Invoke(New Action(Sub()
                                     grp.Controls.Add(todayContainer)
                                     FlowLayoutPanel1.Controls.Add(grp)
                                 End Sub))
        End If
        ' Only the today loop resizes the groups and pumps messages after each item, so the group
        ' grows to fit its container while items are added.
        For Each model As cCloudModelInfo In TodaysList
            Me.Invoke(New Action(Sub()
                                     todayContainer.Add(model, "")
                                 End Sub))
            RefreshLayout()
            Application.DoEvents()
        Next
        'Earlier this week
        Dim thisWeekContainer As New ctlContainer
        AddHandler thisWeekContainer.ObjectSelected, AddressOf Me.Container_ObjectSelected
        If ThisWeekList.Count > 0 Then
            Dim grp As New GroupBox
            grp.Width = FlowLayoutPanel1.Width
            grp.Height = thisWeekContainer.Height
            grp.Text = String.Format("Earlier this week ({0})", ThisWeekList.Count)
            Me.Invoke(New Action(Sub()
                                     grp.Controls.Add(thisWeekContainer)
                                     FlowLayoutPanel1.Controls.Add(grp)
                                 End Sub))
        End If
        For Each model As cCloudModelInfo In ThisWeekList
            Me.Invoke(New Action(Sub()
                                     thisWeekContainer.Add(model, "")
                                 End Sub))
        Next
        'Earlier this year - Month wise

        Dim thisYearContainer As New ctlContainer
        AddHandler thisYearContainer.ObjectSelected, AddressOf Me.Container_ObjectSelected
        If CurrentYearList.Count > 0 Then
            Dim grp As New GroupBox
            grp.Width = FlowLayoutPanel1.Width
            grp.Height = thisYearContainer.Height
            grp.Text = String.Format("Earlier this year ({0})", CurrentYearList.Count)
            Me.Invoke(New Action(Sub()
                                     grp.Controls.Add(thisYearContainer)
                                     FlowLayoutPanel1.Controls.Add(grp)
                                 End Sub))
        End If
        For Each model As cCloudModelInfo In CurrentYearList
            Me.Invoke(New Action(Sub()
                                     thisYearContainer.Add(model, "")
                                 End Sub))
        Next
        'Last year or older
        Dim olderContainer As ctlContainer = New ctlContainer
        AddHandler olderContainer.ObjectSelected, AddressOf Me.Container_ObjectSelected

        If inModelList.Count > 0 Then
            Dim grp As New GroupBox
            grp.Width = FlowLayoutPanel1.Width
            grp.Height = olderContainer.Height
            grp.Text = String.Format("A long time ago ({0})", inModelList.Count)
            Me.Invoke(New Action(Sub()
                                     grp.Controls.Add(olderContainer)
                                     FlowLayoutPanel1.Controls.Add(grp)
                                 End Sub))

        End If
        For Each model As cCloudModelInfo In inModelList
            Me.Invoke(New Action(Sub()
                                     olderContainer.Add(model, "")
                                 End Sub))
        Next
    End Sub

    ''' <summary>
    ''' Builds a read-only, single-column grid with one full-row selection at a time, newest models
    ''' first, inside a group box at table cell 0,1. A new grid replaces tGrdView on each call and
    ''' gets its own SelectionChanged handler.
    ''' </summary>
    Private Sub UpdateViewList(inModelList As List(Of cCloudModelInfo))
        inModelList = inModelList.OrderByDescending(Function(p As cCloudModelInfo) p.DateModified).ToList()
        FlowLayoutPanel1.Controls.Clear()
        For Each ctrl As Control In TableLayoutPanel1.Controls
            If ctrl.GetType IsNot GetType(ToolStrip) Then
                TableLayoutPanel1.Controls.Remove(ctrl)
            End If
        Next
        tGrdView = New DataGridView
        tGrdView.AllowUserToDeleteRows = False
        tGrdView.Dock = DockStyle.Fill
        tGrdView.AllowUserToAddRows = False
        tGrdView.Columns.Add("Name", "Name")
        tGrdView.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        tGrdView.RowHeadersVisible = False
        tGrdView.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        tGrdView.AllowUserToResizeRows = False
        tGrdView.ReadOnly = True
        tGrdView.MultiSelect = False
        For Each model As cCloudModelInfo In inModelList
            ' The row keeps its model in Tag for tGrdView_SelectionChanged.
            Dim index As Integer = tGrdView.Rows.Add(model.ModelName)
            tGrdView.Rows(index).Tag = model
        Next
        AddHandler tGrdView.SelectionChanged, AddressOf tGrdView_SelectionChanged
        Dim grp As New GroupBox
        grp.Padding = New Padding(10, 5, 10, 10)
        grp.Dock = DockStyle.Fill
        grp.Width = FlowLayoutPanel1.Width
        grp.Height = FlowLayoutPanel1.Height
        grp.Controls.Add(tGrdView)
        TableLayoutPanel1.Controls.Add(grp, 0, 1)
    End Sub
    ''' <summary>
    ''' Path.Combine produces backslashes on Windows, while Dropbox paths use "/"; for example
    ''' "/Models\A\b.txt" becomes "/Models/A/b.txt".
    ''' </summary>
    Private Sub UploadFile(localPath As String, serverPath As String)
        serverPath = serverPath.Replace("\", "/")
        Dim dropboxManager As New cDropboxManager()
        AddHandler dropboxManager.UploadFileResult, AddressOf UploadFile_Result
        dropboxManager.UploadFile(localPath, serverPath, m_Service.CliendToken)
    End Sub

    ''' <summary>
    ''' Called once per uploaded entry, so each failed entry shows its own message box.
    ''' </summary>
    Private Sub UploadFile_Result(inStatus As Boolean, inMessage As String)
        If Not inStatus Then
            cCommon.ShowMessage(inMessage, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If m_FolderUploaded = False Then
            m_FolderUploaded = True
            UpdateDropboxList()
        End If


    End Sub

    ''' <summary>
    ''' Runs only when CheckInternetAvailability passes. It collects the folders' files, checks the
    ''' estimated size against the storage figure, and then starts one upload per Files entry.
    ''' </summary>
    Public Sub Upload(uploadFiles() As String, serverPath As String)
        If cCommon.CheckInternetAvailability Then
            Dim fSize As Long = 0
            UpdateStaus(xMessages.Uploading, True)
            Files = New Dictionary(Of String, String)
            For Each uploadItem In uploadFiles
                ' Only folders are taken, whatever other attributes they carry. Plain files in
                ' uploadFiles are skipped, and so is their size.
                If File.GetAttributes(uploadItem).HasFlag(FileAttributes.Directory) Then
                    ' The server path is serverPath plus the folder name; for example
                    ' C:\Temp\ModelA with serverPath "/Models" maps to "/Models\ModelA", which
                    ' UploadFile later turns into "/Models/ModelA".
                    GetAllFiles(uploadItem, Path.Combine(serverPath, Path.GetFileName(uploadItem)))
                    'Find total file size
                    For Each foundFile As String In My.Computer.FileSystem.GetFiles(uploadItem, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, "*.*")
                        Dim fInfo As New FileInfo(foundFile)
                        fSize = fSize + fInfo.Length
                    Next
                End If
            Next

            Dim dpMan As New cDropboxManager
            ' "/" is floating-point division, so calSize is twice the byte total divided by 1024;
            ' for example 3,145,728 bytes gives 3072, and then 6144. That figure is compared
            ' directly with what GetStorageInfo returns.
            Dim calSize = fSize / 1024 * 2
            Dim availabeSpace = dpMan.GetStorageInfo()
            If calSize > availabeSpace Then
                UpdateStaus(String.Empty, False)
                cCommon.ShowMessage(xMessages.NotEnoughSpace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Reset just before sending, so the first successful result of this batch triggers one
            ' list refresh.
            m_FolderUploaded = False
            m_FileCount = Files.Count

            For Each kvp In Files
                UploadFile(kvp.Key, kvp.Value)
            Next
        Else
            MessageBox.Show(xMessages.LimitedConnectivity, xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    ''' <summary>
    ''' Walks the tree depth-first. A subfolder with neither files nor subfolders is queued as an
    ''' entry of its own so that it still exists on the server; any other subfolder is recursed into
    ''' with its name added to serverPath. The files directly in localPath are added last, and keys
    ''' already present are skipped.
    ''' </summary>
    Private Sub GetAllFiles(localPath As String, serverPath As String)
        For Each subDir In Directory.GetDirectories(localPath)
            If (Directory.GetFiles(subDir).Length <= 0) AndAlso (Directory.GetDirectories(subDir).Length <= 0) Then
                'Folder does not consists of any file, create all files manually instead of uploading file
                Files.Add(subDir, Path.Combine(serverPath, Path.GetFileName(subDir)))
            Else
                GetAllFiles(subDir, Path.Combine(serverPath, Path.GetFileName(subDir)))
            End If
        Next

        For Each filePath In Directory.GetFiles(localPath)
            If Not Files.ContainsKey(filePath) Then
                Files.Add(filePath, Path.Combine(serverPath, Path.GetFileName(filePath)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' The deleted path comes from the selected model's ModelPath; FileOperation_Result handles the
    ''' answer.
    ''' </summary>
    Private Sub DeleteDropboxItem(path As String)
        UpdateStaus(xMessages.DeletingModel, True)
        Dim dropboxManager As New cDropboxManager()
        AddHandler dropboxManager.ItemDeleted, AddressOf FileOperation_Result
        dropboxManager.DeleteDropboxItem(path, m_Service.CliendToken)
    End Sub

    ''' <summary>
    ''' The status is cleared first so that, on failure, no stale progress text stays; on success
    ''' the list is reloaded to drop the deleted folder.
    ''' </summary>
    Private Sub FileOperation_Result(inStatus As Boolean, inMessage As String)
        UpdateStaus(String.Empty, False)
        If inStatus Then
            UpdateStaus(xMessages.ModelDeleted, False)
            UpdateDropboxList()
        Else
            cCommon.ShowMessage(inMessage, xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Runs on every selection change, including the ones raised while the grid is filled, so it
    ''' stops when there are no rows or no selected rows.
    ''' </summary>
    Private Sub tGrdView_SelectionChanged(sender As Object, e As EventArgs)
        If tGrdView Is Nothing Then
            Exit Sub
        End If
        If tGrdView.Rows.Count <= 0 OrElse tGrdView.SelectedRows.Count <= 0 Then
            Exit Sub
        End If
        Dim cObject As cCloudModelInfo = DirectCast(tGrdView.SelectedRows(0).Tag, cCloudModelInfo)
        If cObject IsNot Nothing Then
            m_SelectedModel = cObject
        End If
    End Sub

    Private Sub Container_ObjectSelected(sender As Object, inObject As cCloudModelInfo)
        m_SelectedModel = inObject
    End Sub


#End Region

#Region "Toolbar and MenuItem Events"

    ''' <summary>
    ''' Upload needs connectivity; StartProcessing then decides between the stored model path and a
    ''' file dialog.
    ''' </summary>
    Private Sub tsBtnUploadModel_Click(sender As Object, e As EventArgs) Handles tsbUploadModel.Click
        If cCommon.CheckInternetAvailability Then
            StartProcessing()
        Else
            MessageBox.Show(xMessages.LimitedConnectivity, xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Only the Dropbox case reloads; for other clouds nothing happens.
    ''' </summary>
    Private Sub tsBtnRefresh_Click(sender As Object, e As EventArgs) Handles tsbRefresh.Click
        Try
            If cCommon.CheckInternetAvailability Then
                Select Case xAppViewer.SelectedCloud
                    Case eCloudStorage.Dropbox
                        UpdateDropboxList()
                End Select
            Else
                MessageBox.Show(xMessages.LimitedConnectivity, xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            xAppViewer.HandleException("Error occurred while refreshing view.", ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Needs a selected model and a Yes in the confirmation box; the whole folder at ModelPath is
    ''' what gets deleted.
    ''' </summary>
    Private Sub tspDeleteModel_Click(sender As Object, e As EventArgs) Handles tsbDelete.Click
        Try
            If cCommon.CheckInternetAvailability Then
                Select Case xAppViewer.SelectedCloud
                    Case eCloudStorage.Dropbox
                        If m_SelectedModel Is Nothing Then Exit Sub
                        If MessageBox.Show(xMessages.ConfirmDelete, xAppViewer.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                            DeleteDropboxItem(m_SelectedModel.ModelPath)
                        End If
                End Select
            Else
                MessageBox.Show(xMessages.LimitedConnectivity, xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            xAppViewer.HandleException("Error occurred while deleting model.", ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The Tag names the view the next click will show: "grid" builds the grouped view and stores
    ''' "list", and "list" does the reverse. The icon shows the other view, and SelectedView records
    ''' the current one so UpdateView redraws it after a refresh.
    ''' </summary>
    Private Sub tspChangeView_Click(sender As Object, e As EventArgs) Handles tsbChangeView.Click
        Try
            m_SelectedModel = Nothing
            Dim tag As String = tsbChangeView.Tag.ToString()
            If tag = "grid" Then
                tsbChangeView.Image = My.Resources.Resources.ListView32x32
                tsbChangeView.ToolTipText = xMessages.ChangeViewList
                UpdateViewGrid(xAppViewer.UploadedModels)
                tsbChangeView.Tag = "list"
                xAppViewer.SelectedView = eViewType.Grid
            ElseIf tag = "list" Then
                tsbChangeView.Image = My.Resources.Resources.GridView32x32
                tsbChangeView.ToolTipText = xMessages.ChangeViewGrid
                UpdateViewList(xAppViewer.UploadedModels)
                tsbChangeView.Tag = "grid"
                xAppViewer.SelectedView = eViewType.List
            End If
        Catch ex As Exception
            xAppViewer.HandleException("Error occurred while changing view.", ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
        End Try
    End Sub


    ''' <summary>
    ''' Progress messages from the shared publisher show in the status bar with the progress bar
    ''' visible.
    ''' </summary>
    Public Sub ReceiveLogMessage(inMessage As String)
        UpdateStaus(inMessage, True)
    End Sub

    Private Sub tspExit_Click(sender As Object, e As EventArgs) Handles tsbExit.Click
        Try
            Application.Exit()
        Catch ex As Exception
            xAppViewer.HandleException("Error occurred during logout.", ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
        End Try
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        Dim dlg As New fSearch
        dlg.ShowDialog()
    End Sub

    Private Sub tsmiLogout_Click(sender As Object, e As EventArgs) Handles tsmiLogout.Click
        'Clears the credential and close the application
        Try
            My.Settings.UserName = String.Empty
            My.Settings.Password = String.Empty
            My.Settings.Save()
            Application.Exit()
        Catch ex As Exception
            xAppViewer.HandleException("Error occurred during logout.", ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
        End Try
    End Sub

    Private Sub tsmiAccountSettings_Click(sender As Object, e As EventArgs) Handles tsmiAccountSettings.Click
        cCommon.OpenInBrowser("https://cloud.vendor.example/user")
    End Sub

    Private Sub tsmiFAQs_Click(sender As Object, e As EventArgs) Handles tsmiFAQs.Click
        cCommon.OpenInBrowser("https://cloud.vendor.example/faq")
    End Sub

    Private Sub tsmiZENLELIXOnTheWeb_Click(sender As Object, e As EventArgs) Handles tsmiZENLELIXOnTheWeb.Click
        cCommon.OpenInBrowser("https://www.vendor.example")
    End Sub


    Private Sub tsmiFeedback_Click(sender As Object, e As EventArgs) Handles tsmiFeedback.Click
        cCommon.OpenInBrowser("https://cloud.vendor.example/feedback")
    End Sub

    Private Sub tsmiAbout_Click(sender As Object, e As EventArgs) Handles tsmiAbout.Click
        Try
            Dim dlg As New fAbout
            dlg.ShowDialog()
        Catch ex As Exception
            xAppViewer.HandleException("Error occurred while displaying about.", ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' With more than one running instance in INTEGRATED mode, the upload stops; "And" evaluates
    ''' both conditions every time.
    ''' </summary>
    Private Sub StartProcessing()
        If xAppViewer.GetNumberOfInstancesSelectedApp().Count > 1 And xAppViewer.ApplicationMode = eAppMode.INTEGRATED Then
            MessageBox.Show(xMessages.MultipleInstancesOfApp, xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' A stored path to an existing file, such as one set by RequestCompleted, skips the
        ' dialog.
        If Not String.IsNullOrEmpty(xAppViewer.ModelNameAndPath) AndAlso File.Exists(xAppViewer.ModelNameAndPath) Then
            UploadModel()

        Else
            Dim dlg As New OpenFileDialog
            dlg.Title = "Open Model"
            dlg.DefaultExt = xAppViewer.ModelFileNameExt
            ' With extension "abc" the filter reads "Model Files (*.abc)| *.abc".
            dlg.Filter = String.Format("Model Files (*.{0})| *.{1}", xAppViewer.ModelFileNameExt, xAppViewer.ModelFileNameExt)
            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                xAppViewer.ModelNameAndPath = dlg.FileName
                UploadModel()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The toolbar is disabled during extraction and the start of the upload, and the Finally block
    ''' turns it back on even after an exception. The uploaded folder is TempPath plus the extracted
    ''' model's name without its extension. The other cloud cases do nothing.
    ''' </summary>
    Private Sub UploadModel()
        UpdateStaus(xMessages.PreparingModel, True)
        Try
            Select Case xAppViewer.SelectedCloud
                Case eCloudStorage.Dropbox
                    tsMain.Refresh()
                    tsMain.Enabled = False
                    If xAppViewer.ExtractData() Then
                        Dim files As New List(Of String)
                        files.Add(xAppViewer.TempPath & "\" & Path.GetFileNameWithoutExtension(xAppViewer.ExtractedModelPath))
                        Upload(files.ToArray(), xAppViewer.CloudStorageDirectory)
                    End If
                Case eCloudStorage.ZENLELIXCloud
                Case eCloudStorage.GoogleDrive
                Case eCloudStorage.OneDrive
                Case eCloudStorage.None
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            tsMain.Enabled = True
        End Try

        UpdateStaus(String.Empty, False)
    End Sub


#Region "StatsBar Methods"

    ''' <summary>
    ''' Any exception from setting Visible is swallowed, so status updates never fail because of the
    ''' progress bar.
    ''' </summary>
    Private Sub EnableProgressBar(inVisible As Boolean)
        Try
            tspProgressBar.Visible = inVisible
        Catch ex As Exception
            Return
        End Try
    End Sub

    ''' <summary>
    ''' DoEvents first handles pending messages. BeginInvoke only queues the text change, so the new
    ''' text appears after this method returns, while the progress bar changes at once. An empty
    ''' message always hides the bar.
    ''' </summary>
    Private Sub UpdateStaus(inMessage As String, inShowProgressBar As Boolean)
        Windows.Forms.Application.DoEvents()
        Me.BeginInvoke(New Action(Sub()
                                      tspMessage.Text = inMessage
                                  End Sub))
        If Not String.IsNullOrEmpty(inMessage) Then
            Call EnableProgressBar(inShowProgressBar)
        Else
            Call EnableProgressBar(False)
        End If
    End Sub

#End Region
#Region "Cloud Connection Update"
    Public Sub ColudConnectionStatus(inStatus As Boolean)
        UpdateCloudStatus(inStatus)
    End Sub

    ''' <summary>
    ''' The icons are looked up by resource name: "cloudConnected" when connected, "cloudNotOK"
    ''' otherwise.
    ''' </summary>
    Private Sub UpdateCloudStatus(inConnected As Boolean)
        If inConnected Then
            tspColudStatus.Image = My.Resources.ResourceManager.GetObject("cloudConnected")
            Exit Sub
        End If
        tspColudStatus.Image = My.Resources.ResourceManager.GetObject("cloudNotOK")
    End Sub
#End Region

#Region "Refresh Layout"

    Private Sub fModelChooser_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        RefreshLayout()
    End Sub

    ''' <summary>
    ''' Each child is set to the panel width minus 35. Group boxes also get 10-pixel margins and,
    ''' when their first child is a ctlContainer, that container's GetSize as their height. Layout
    ''' is resumed in Finally even if sizing throws, and PerformLayout then runs a single layout
    ''' pass.
    ''' </summary>
    Private Sub RefreshLayout()
        Try
            FlowLayoutPanel1.SuspendLayout()
            For Each ctrl As Control In FlowLayoutPanel1.Controls
                ctrl.Width = FlowLayoutPanel1.Width - 35
                If ctrl.GetType() = GetType(GroupBox) Then
                    'Add sapce between groups
                    ctrl.Margin = New Padding(10, 10, 10, 10)
                    Dim pctrl As ctlContainer
                    pctrl = TryCast(ctrl.Controls(0), ctlContainer)
                    If pctrl IsNot Nothing Then
                        ctrl.Height = pctrl.GetSize()
                    End If
                End If
            Next
        Finally
            FlowLayoutPanel1.ResumeLayout(False)
            FlowLayoutPanel1.PerformLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Redraws the current view from UploadedModels without flipping the toolbar Tag; the icon
    ''' shown is the one for the other view.
    ''' </summary>
    Private Sub UpdateView()
        Select Case xAppViewer.SelectedView
            Case eViewType.Grid
                tsbChangeView.Image = My.Resources.Resources.ListView32x32
                tsbChangeView.ToolTipText = xMessages.ChangeViewList
                UpdateViewGrid(xAppViewer.UploadedModels)
            Case eViewType.List
                tsbChangeView.Image = My.Resources.Resources.GridView32x32
                tsbChangeView.ToolTipText = xMessages.ChangeViewGrid
                UpdateViewList(xAppViewer.UploadedModels)
        End Select
    End Sub

#End Region

End Class
