' Holds the application's shared state and runs its top-level flow. The constructor sets up
' logging, shared helpers and per-application file settings, and ShowDashBoard gates the model
' chooser behind connectivity and sign-in. ExtractData runs an extraction on the model at
' ModelNameAndPath through a version-specific handler from GetETBASObject or GetSAPObject. All
' fields are Shared, so every instance and static method works on one state, and AppType,
' ApplicationMode, UserData and ModelNameAndPath must be set before ExtractData. Errors pass
' through HandleException to WriteLog. Option Compare Text makes the string comparisons here
' case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports DorleRix.ETABSHandler
Imports DorleRix.ETABSHandlerV16

Public Class xAppViewer
    Public Const ApplicationNameConst As String = "ValneFen"

    ''' <summary>
    ''' Passed as the version argument to every handler built in GetETBASObject; SAP2000VERSION
    ''' plays the same role in GetSAPObject.
    ''' </summary>
    Public Const ETABSVERSION As String = "2"
    Public Const SAP2000VERSION As String = "2"

    ''' <summary>
    ''' Required path to save all the log and error information.
    ''' </summary>
    Public Shared ApplicationPath As String = String.Empty


    ''' <summary>
    ''' Required path to save all the data related to the uploading, downloading functions. 
    ''' </summary>
    Public Shared TempPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\ZenleLixCloud"

    ''' <summary>
    ''' Gets or sets the user selected cloud storage name.
    ''' </summary>
    Public Shared SelectedCloud As eCloudStorage = eCloudStorage.None

    ''' <summary>
    ''' Gets or sets the Process name of the Selected Application. User to identify the number of instances of the selected (current) process and send messages
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ProcessName As String = String.Empty

    Public Shared UploadedModels As List(Of cCloudModelInfo) = New List(Of cCloudModelInfo)
    Public Shared Logger As cLogger = New cLogger

    ''' <summary>
    ''' Gets or sets the directory name in the cloud storage.
    ''' </summary>
    Public Shared CloudStorageDirectory As String = String.Empty

    ''' <summary>
    ''' Gets or sets the selected file name extension.
    ''' [EDB or SDB]
    ''' </summary>
    Public Shared ModelFileNameExt As String = String.Empty

    ''' <summary>
    ''' Gets or sets the name of the application.
    ''' </summary>
    Public Shared ApplicationName As String = ApplicationNameConst

    ''' <summary>
    ''' Gets or sets the name of the application mode[STANDALONE/REMOTE]. 
    ''' STANDALONE - Run the User Interface only.
    ''' REMOTE - Connnect to an exernal application and run process. 
    ''' </summary>
    Public Shared ApplicationMode As eAppMode

    ''' <summary>
    ''' Gets or sets the type of application to be run [ETABS/SAP2000].
    ''' </summary>
    Public Shared AppType As eApp = eApp.ETABS

    ''' <summary>
    ''' Gets or sets the View type of the Model Chooser Form. 
    ''' </summary>
    Public Shared SelectedView As eViewType = eViewType.Grid

    ''' <summary>
    ''' Gets or sets the AWS S3 Bucket Name.
    ''' </summary>
    Public Shared BucketName As String = "cloud-dev.storage.example"

    ''' <summary>
    ''' While this is False, HandleException's message boxes append the exception's stack trace.
    ''' </summary>
    Private Shared ForRelease As Boolean = False
    ''' <summary>
    ''' This is ExtractData's input path. Its Finally block clears it in STANDALONE and REMOTE modes
    ''' even after an early return, so callers must set it again before every extraction.
    ''' </summary>
    Public Shared ModelNameAndPath As String
    Public Shared ExtractedModelPath As String
    Public Shared ModelName As String
    Public Shared ModelPath As String
    Public Shared ModelID As String

    Public Shared SaveAnalysisResults As Boolean
    Public Shared IsModelAnalyzed As Boolean

    Public Shared GlobalEvents As cEventsPublisher
    Public Shared ProgressBar As fProgressControl
    Public Shared UserData As cAuthResponse
    Public Shared CloudManager As cCloudServerManager
    Public Shared UploadOptions As cUploadOptions
    Public Shared EventsPublisher As cEventsPublisher

    ''' <summary>
    ''' Creates a new instance of the <see cref="xAppViewer"/> class.
    ''' </summary>
    Public Sub New()
        ' Runs on every construction, so each new instance points WriteLog at a new file name
        ' stamped with the current time.
        InitializeLogFile()
        ' UploadOptions is replaced on each construction, while ProgressBar and CloudManager are
        ' created once and then reused by later instances.
        UploadOptions = New cUploadOptions
        If ProgressBar Is Nothing Then
            ProgressBar = New fProgressControl
        End If

        If CloudManager Is Nothing Then
            CloudManager = New cCloudServerManager
        End If

        ' AppType must be set before construction. Any other eApp value leaves the extension,
        ' storage directory and process name as they were, which is empty on a first run.
        Select Case AppType
            Case eApp.ETABS
                ModelFileNameExt = "edb"
                CloudStorageDirectory = "ETABS"
                ProcessName = "ETABS"
            Case eApp.SAP2000
                ModelFileNameExt = "sdb"
                CloudStorageDirectory = "SAP2000"
                ProcessName = "SAP2000"
        End Select
    End Sub


    ''' <summary>
    ''' Starts the plugin application.
    ''' </summary>
    Public Sub ShowDashBoard()

        ' Connectivity is checked first, so no dialog opens while offline.
        If cCommon.CheckInternetAvailability = False Then
            MessageBox.Show(xMessages.LimitedConnectivity, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim showModelChooser As Boolean = False
        ' A validated UserData from an earlier call skips the sign-in dialog.
        If UserData IsNot Nothing AndAlso UserData.isValidated Then
            showModelChooser = True
        End If

        If showModelChooser = False Then
            Dim sfLogin = New fSignInPage
            If sfLogin.ShowDialog() = DialogResult.OK Then
                ' UserData is read here without a Nothing check, so a dialog result of OK requires
                ' that UserData has been assigned.
                If UserData.isValidated Then
                    showModelChooser = True
                End If
            End If
        End If

        If showModelChooser Then
            Dim fModelChooser = New fModelChooser
            fModelChooser.ShowDialog()
        End If

    End Sub


    ''' <summary>
    ''' Extracts the information from the currently active model in the selected application. This method generates the .CRD file to upload
    ''' </summary>
    ''' <returns>True if the extraction process is successful. Returns false if the extraction process is Cancelled or fails</returns>
    Public Shared Function ExtractData() As Boolean
        ' result stays False on every failure path and becomes True only after a non-critical
        ' outcome.
        Dim result As Boolean = False
        Try

            ' Example: the path C:\Models\Tower.edb gives ModelName Tower and ModelPath C:\Models;
            ' ModelName also becomes the model id below.
            ModelName = System.IO.Path.GetFileNameWithoutExtension(ModelNameAndPath)
            ModelPath = System.IO.Path.GetDirectoryName(ModelNameAndPath)
            ' TempPath is reset on every call, discarding any value assigned to it earlier.
            TempPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\ZenleLixCloud"
            '' Confirm wether the model is saved or not
            If ModelName = "(Untitled)" Then
                MessageBox.Show(xMessages.UnsavedModel, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            ' Set to True for every named model, before the file check and whatever the extraction
            ' outcome.
            IsModelAnalyzed = True

            If System.IO.File.Exists(ModelNameAndPath) = False Then
                MessageBox.Show(xMessages.ModelNotFound, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return result
            End If

            Dim appHandler As IOAPIHandler = Nothing

            ' An AppType outside these cases leaves appHandler as Nothing. Both getters already
            ' show their own message on failure, so the check below returns False without another
            ' message.
            Select Case AppType
                Case eApp.ETABS
                    appHandler = GetETBASObject()
                Case eApp.SAP2000
                    appHandler = GetSAPObject()
            End Select


            If appHandler Is Nothing Then Return False

            Dim launchParams As New cLaunchParam
            ' UserData.UserInfo is read without a Nothing check, so a signed-in user, as
            ' ShowDashBoard arranges, is required before extraction.
            launchParams.UserId = UserData.UserInfo.UserID

            launchParams.ModelId = ModelName
            launchParams.ModeldPath = ModelPath
            launchParams.ApplicationPath = ApplicationPath
            launchParams.GetAnalysisResults = True
            ' DoEvents lets the UI handle pending messages before the extraction call below
            ' occupies this thread.
            Application.DoEvents()
            cResultsIO.DeletePreviouslyUploadedModel(launchParams.ModelId)
            Dim status As cStatusLog = appHandler.StartDataExtraction(launchParams)
            Dim lastMessage As cImportMessage = status.FinalOutCome()

            Logger.WriteLog(String.Empty, eLogType.Info, True, False)

            ' Any non-OK outcome is shown unless in REMOTE mode, but only CricalError and
            ' UserActionCrical return False; other non-OK types still continue to success.
            If lastMessage.MsgType <> eMessageType.OK Then
                If ApplicationMode <> eAppMode.REMOTE Then
                    ErrorBox.Show(ApplicationName, lastMessage.Message, status, SystemIcons.Error)
                End If

                If lastMessage.MsgType = eMessageType.CricalError Or lastMessage.MsgType = eMessageType.UserActionCrical Then
                    Return False
                End If
            End If
            ' The path is built from TempPath and UploadOptions.ModelName, not from ModelName.
            ' With UploadOptions.ModelName set to Tower, it is TempPath followed by \Tower.crd;
            ' Path.Combine with one argument returns that argument unchanged.
            ExtractedModelPath = IO.Path.Combine(TempPath & String.Format("\{0}.crd", UploadOptions.ModelName))
            result = True

        Catch ex As OutOfMemoryException
            ' Logged as Fatal and reported in a message box in every mode, unlike the outcome box
            ' above.
            HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.Fatal)
            MessageBox.Show(xMessages.OutOfMemory, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As cCancelProcessException

        Catch ex As Exception
            ' A cancellation is caught by the empty handler above and returns False without a
            ' message; any other exception is logged as Fatal and shown with its text.
            HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.Fatal)
            MessageBox.Show(String.Format("Error occurred while extracting data.{0}", ex.Message), ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Also runs after the early returns, so in these two modes ModelNameAndPath is cleared
            ' whether or not extraction succeeded.
            If ApplicationMode = eAppMode.STANDALONE Or ApplicationMode = eAppMode.REMOTE Then
                ModelNameAndPath = String.Empty
            End If
        End Try
        Return result
    End Function

    Public Shared Sub InitializeLogFile()
        ' Fallback prefix, kept only when reading MachineName throws.
        Dim filePrefix As String = "TESTPC-"
        Try
            filePrefix = System.Environment.MachineName & "-"
        Catch ex As Exception
        End Try

        ' Log files are kept under Application.UserAppDataPath, in a subfolder created on first
        ' use.
        Dim directory As String = Application.UserAppDataPath & "\Log Files"
        If My.Computer.FileSystem.DirectoryExists(directory) = False Then
            My.Computer.FileSystem.CreateDirectory(directory)
        End If

        ' The stamp puts the day before the month and uses unpadded 12-hour h, m and s. Two names
        ' built in the same second, or twelve hours apart on the same day, therefore coincide, and
        ' WriteLog appends to the same file.
        LogFile = directory & "\" & filePrefix & Now.ToString("yyyy-dd-MM-h-m-s") & ".log"
    End Sub

    ''' <summary>
    ''' Saves nothing when no icon can be read from inModelPath.
    ''' </summary>
    Public Shared Sub SaveImageFile(inUserID As String, inModelID As String, inModelPath As String)
        Dim results = New cResultsIO
        Dim icon = ExtractIconFromModelFile(inModelPath)
        If icon IsNot Nothing Then
            results.SaveImageBase64(inUserID, inModelID, icon)
        End If
    End Sub

#Region "Extract Icon from Model File"

    Private Shared Function ExtractIconFromModelFile(ByRef InFileName As String) As Bitmap
        Try
            ' The file is opened read-only with FileShare.Read, so opening fails if another
            ' process holds it open for writing.
            Using fileStream = New FileStream(InFileName, FileMode.Open, FileAccess.Read, FileShare.Read)

                Dim bytes(15) As Byte
                ' The layout read here is a 16-byte header checked by IsModelFileHeader, two more
                ' 16-byte blocks that are decoded and discarded, a 4-byte length, and then that
                ' many bytes of image data.
                fileStream.Read(bytes, 0, 16)
                If IsModelFileHeader(ByteArraytoStr(bytes)) Then

                    fileStream.Read(bytes, 0, 16)
                    ByteArraytoStr(bytes)

                    fileStream.Read(bytes, 0, 16)
                    ByteArraytoStr(bytes)

                    ' ReDim bytes(4) gives five elements; ToInt32 reads the first four in the
                    ' machine's byte order.
                    ReDim bytes(4)
                    fileStream.Read(bytes, 0, 4)
                    Dim intCnt = BitConverter.ToInt32(bytes, 0)
                    ' ReDim bytes(intCnt) allocates intCnt + 1 bytes, so the buffer ends with one
                    ' extra zero byte after the image data; a negative length ends in an exception
                    ' caught below.
                    ReDim bytes(intCnt)
                    fileStream.Read(bytes, 0, intCnt)
                    ' Image.FromStream decodes the buffer; any stream or decode error is logged
                    ' below, and the method returns Nothing.
                    Return CType(Image.FromStream(New MemoryStream(bytes)), Bitmap)
                End If
            End Using
        Catch ex As Exception
            HandleException(ex.Message, ex)
        End Try
        ' Reached without logging on a header mismatch, and also after any logged exception.
        Return Nothing
    End Function

    ''' <summary>
    ''' True only when the decoded header is at least five characters long and starts with ETABS or
    ''' SAP20, compared case-insensitively under Option Compare Text.
    ''' </summary>
    Private Shared Function IsModelFileHeader(ByVal inStr As String) As Boolean
        Dim result As Boolean
        If Len(inStr) >= 5 Then
            If Left(inStr, 5) = "ETABS" Or Left(inStr, 5) = "SAP20" Then
                result = True
            Else
                result = False
            End If
        Else
            result = False
        End If
        Return result
    End Function

    Private Shared Function ByteArraytoStr(ByVal dBytes() As Byte) As String
        ' Static keeps one UTF8Encoding instance across calls; it replaces invalid byte sequences
        ' rather than throwing.
        Static objUTF8Encoding As New Text.UTF8Encoding()
        Return objUTF8Encoding.GetString(dBytes)
    End Function

#End Region


    ''' <summary>
    ''' Deletes TempPath with all of its contents; any failure, such as a file still in use, is
    ''' ignored silently.
    ''' </summary>
    Public Shared Sub CleanUploadDirectory()
        Try
            If System.IO.Directory.Exists(TempPath) Then
                System.IO.Directory.Delete(TempPath, True)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Collects every running process whose name matches ProcessName case-insensitively. An
    ''' exception during enumeration is swallowed, and the processes gathered so far are returned.
    ''' </summary>
    Public Shared Function GetNumberOfInstancesSelectedApp() As List(Of Process)
        Dim processList = New List(Of Process)
        Try
            For Each element As Process In Process.GetProcesses()
                If element.ProcessName = ProcessName Then
                    processList.Add(element)
                End If
            Next
        Catch ex As Exception
        End Try
        Return processList
    End Function


    ''' <summary>
    ''' Returns the handler for the installed or currently opened instance of SAP2000.
    ''' </summary>
    ''' <returns>An <see cref="IOAPIHandler"/> based on the version of SAP2000, or Nothing if no supported version is found.</returns>
    Private Shared Function GetSAPObject() As IOAPIHandler
        Dim result As IOAPIHandler = Nothing


        ' STANDALONE starts a new application instance from an installed version; every other mode
        ' attaches to an object that is already running.
        If ApplicationMode = eAppMode.STANDALONE Then
            '---------------------------------------------------------------------------------------------------
            ' Create an instance of the SAP2000 object from the latest installed version of SAP2000 on the machine
            '---------------------------------------------------------------------------------------------------

            '' get sap installation path
            Dim sapInfo = New cSAPInfo
            Dim installedVersions = sapInfo.FindInstalledVersionsOfSAP()

            If installedVersions.Count = 0 Then
                MessageBox.Show(xMessages.FailedToFindSAP2000, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return result
            End If

            ' Only the first entry is used, in the order FindInstalledVersionsOfSAP returns them.
            Dim verInfo = installedVersions.FirstOrDefault()
            Dim sapPath = verInfo.InstallLocation

            ' Major versions below 19 are rejected; 19 and 20 take the SAP2000v19 branch, and 21
            ' or above take SAP2000v1. Example: VersionMajor 20 builds SAPHandlerV19, and 22
            ' builds SAPHandler.
            If verInfo.VersionMajor < 19 Then
                MessageBox.Show(xMessages.FailedToFindSAP2000, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return result
            End If


            If verInfo.VersionMajor > 20 Then
                Dim helper = New SAP2000v1.Helper()
                Dim SapObject As SAP2000v1.cOAPI = helper.CreateObject(sapPath)
                result = New SAPHandler(SapObject, SAP2000VERSION)
            Else
                Dim helper = New SAP2000v19.Helper()
                Dim SapObject As SAP2000v19.cOAPI = helper.CreateObject(sapPath)
                result = New SAPHandlerV19(SapObject, SAP2000VERSION)
            End If
        Else
            ' GetObject with no path returns the running object registered under this ProgID. If
            ' none is running it throws, and ExtractData's general handler shows the error.
            Dim SapObject = GetObject(Nothing, "ZENLELIX.SAP2000.API.SapObject")
            Select Case True
                ' Select Case True runs the first case whose test is True: v19 and v20 objects go
                ' to SAPHandlerV19, and v1 objects go to SAPHandler.
                Case TypeOf SapObject Is SAP2000v19.cOAPI, TypeOf SapObject Is SAP2000v20.cOAPI
                    result = New SAPHandlerV19(TryCast(SapObject, SAP2000v19.cOAPI), SAP2000VERSION)
                Case TypeOf SapObject Is SAP2000v1.cOAPI
                    result = New SAPHandler(TryCast(SapObject, SAP2000v1.cOAPI), SAP2000VERSION)
                Case Else
                    MessageBox.Show(xMessages.FailedToFindSAP2000, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return result
            End Select
        End If

        Return result
    End Function


    ''' <summary>
    ''' Returns the handler for the installed or currently opened instance of ETABS.
    ''' </summary>
    ''' <returns>An <see cref="IOAPIHandler"/> based on the version of ETABS, or Nothing if no supported version is found.</returns>
    Private Shared Function GetETBASObject() As IOAPIHandler
        Dim result As IOAPIHandler = Nothing

        If ApplicationMode = eAppMode.STANDALONE Then
            '---------------------------------------------------------------------------------------------------
            ' Create an instance of the ETABS object from the latest installed version of ETABS on the machine
            '---------------------------------------------------------------------------------------------------
            '' get the installation path
            Dim etabsInfo = New cETABSInfo
            Dim installedVersions = etabsInfo.FindAllInstalledVersions()
            If installedVersions.Count = 0 Then
                MessageBox.Show(xMessages.FailedToFindApp, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return result
            End If


            Dim verInfo = installedVersions.FirstOrDefault()
            Dim etabsPath = verInfo.InstallLocation

            ' Major versions below 16 are rejected; 16 and 17 use ETABS2016 with ETABSHandlerV16,
            ' and 18 or above use ETABSv1 with ETABSHandler. Example: VersionMajor 17 builds
            ' ETABSHandlerV16.
            If verInfo.VersionMajor < 16 Then
                MessageBox.Show(xMessages.FailedToConnectETABS, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return result
            End If

            If verInfo.VersionMajor > 17 Then
                Dim helper = New ETABSv1.Helper()
                Dim ETABSObject As ETABSv1.cOAPI = helper.CreateObject(etabsPath)
                result = New ETABSHandler(ETABSObject, ETABSVERSION)
            Else
                Dim helper = New ETABS2016.Helper()
                Dim ETABSObject As ETABS2016.cOAPI = helper.CreateObject(etabsPath)
                result = New ETABSHandlerV16(ETABSObject, ETABSVERSION)
            End If
        Else
            ' Attaches to the running object under this ProgID. ETABSv17 and ETABS2016 objects get
            ' ETABSHandlerV16, ETABSv1 objects get ETABSHandler, and any other type shows an error
            ' and returns Nothing.
            Dim ETABSobject = GetObject(Nothing, "ZENLELIX.ETABS.API.ETABSObject")
            Select Case True
                Case TypeOf ETABSobject Is ETABSv17.cOAPI Or TypeOf ETABSobject Is ETABS2016.cOAPI
                    result = New ETABSHandlerV16(TryCast(ETABSobject, ETABS2016.cOAPI), ETABSVERSION)
                Case TypeOf ETABSobject Is ETABSv1.cOAPI
                    result = New ETABSHandler(TryCast(ETABSobject, ETABSv1.cOAPI), ETABSVERSION)
                Case Else
                    MessageBox.Show(xMessages.FailedToConnectETABS, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return result
            End Select
        End If

        Return result
    End Function


    Friend Shared ReadOnly Property Is64BitOS() As Boolean
        Get
            Return System.Environment.Is64BitOperatingSystem
        End Get
    End Property

    Public Shared Sub HandleException(ByVal inMsg As String, ByVal inEx As System.Exception, Optional ByVal inAction As eExceptionActions = eExceptionActions.AddToLog, Optional ByVal inLevel As eExceptionLevels = eExceptionLevels.None, Optional ByVal inUserAction As String = Nothing,
                               Optional InformClientApp As Boolean = False)
        ' REMOTE mode never shows a box. Otherwise AddToLog only logs, and both display actions
        ' show the message, exception text and user action, with the stack trace added while
        ' ForRelease is False.
        If ApplicationMode = eAppMode.REMOTE Then
        Else
            Select Case inAction
                Case eExceptionActions.AddToLog
                    ' Nothing else needs to be done
                Case eExceptionActions.ShowMessage
                    If ForRelease Then
                        ' inEx is used here without a Nothing check, so the display actions need a
                        ' real exception.
                        MsgBox(inMsg + vbCrLf + inEx.Message + vbCrLf + inUserAction, MsgBoxStyle.Information)
                    Else
                        MsgBox(inMsg + vbCrLf + inEx.Message + vbCrLf + inUserAction + vbCrLf + inEx.StackTrace, MsgBoxStyle.Information)
                    End If
                Case eExceptionActions.ShowMessageAndLog
                    If ForRelease Then
                        MsgBox(inMsg + vbCrLf + inEx.Message + vbCrLf + inUserAction, MsgBoxStyle.Information)
                    Else
                        MsgBox(inMsg + vbCrLf + inEx.Message + vbCrLf + vbCrLf + inUserAction + inEx.StackTrace, MsgBoxStyle.Information)
                    End If
            End Select
        End If

        ' Logging depends only on inEx, not on inAction, so every action, including ShowMessage,
        ' writes the log. The fields are joined with commas: message, level, user action,
        ' exception text and stack trace.
        If Not inEx Is Nothing Then
            WriteLog(String.Format("{0},{1},{2},{3},{4}", inMsg, inLevel.ToString, inUserAction, inEx.Message, inEx.StackTrace))
        End If
    End Sub


    ''' <summary>
    ''' Nothing until InitializeLogFile runs; WriteLog and GetPathOfLogFile both depend on it.
    ''' </summary>
    Private Shared LogFile As String

    Public Shared Sub WriteLog(ByVal inText As String)
        Try
            ' Each entry is a timestamp and comma, the text, a line break, and then a dashed
            ' separator line. Write errors are swallowed, so logging never throws to the caller.
            inText = Now.ToString("yyyy-dd-MM h:m:s") & "," & inText + vbCrLf
            If Not LogFile Is Nothing Then
                My.Computer.FileSystem.WriteAllText(LogFile, inText, True)
                inText = "---------------------------------------------------------------------------------------------------------"
                My.Computer.FileSystem.WriteAllText(LogFile, inText, True)
                My.Computer.FileSystem.WriteAllText(LogFile, vbCrLf, True)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing before InitializeLogFile has run.
    ''' </summary>
    Public Shared Function GetPathOfLogFile() As String
        Return LogFile
    End Function

End Class
