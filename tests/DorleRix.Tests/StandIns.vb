Imports System.Diagnostics
Imports System.Threading

''' <summary>
''' The stand-ins the program talks to, set up once for the test run: the cloud server stand-in on
''' the address in the settings, with test users, and a Dropbox stand-in root of its own. Each test
''' starts from Reset: nobody signed in, no saved credentials, the demo account's models only.
''' </summary>
Public Class StandIns
    Implements IDisposable

    Public Shared ReadOnly Root As String = FindRoot()
    Public Shared ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "DorleRixTests")
    Public Shared ReadOnly DropboxRoot As String = Path.Combine(Work, "dropbox")
    Friend Shared ReadOnly Settings As Global.DorleRix.My.MySettings = Global.DorleRix.My.MySettings.Default
    Private m_Server As Process

    Public Sub New()
        If Directory.Exists(Work) Then Directory.Delete(Work, True)
        Directory.CreateDirectory(DropboxRoot)
        ' Mono's file dialog opens in the folder it last showed, often the desktop, and stops with a
        ' message where that folder is missing.
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
        Environment.SetEnvironmentVariable("DROPBOX_STANDIN_ROOT", DropboxRoot)
        Dim users = Path.Combine(Work, "users.txt")
        File.WriteAllText(users, "demo" & vbTab & "demo123" & vbTab & "1" & vbTab & "Demo User" & vbTab & "demo-token" & vbLf &
                                 "nodbx" & vbTab & "pw" & vbTab & "2" & vbTab & "No Dropbox" & vbTab & vbLf &
                                 "stale" & vbTab & "pw" & vbTab & "3" & vbTab & "Stale Token" & vbTab & "revoked-token" & vbLf)
        StartServer(users)
    End Sub

    Private Sub StartServer(users As String)
        m_Server = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" {2}", Path.Combine(Root, "stubs", "ZenleLixCloud", "bin", "Debug", "net48", "ZenleLixCloud.exe"), users, Settings.ZenleLixCloudURL)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        If m_Server.StandardOutput.ReadLine() Is Nothing Then Throw New InvalidOperationException("The cloud server stand-in did not start.")
    End Sub

    ''' <summary>
    ''' Stops the cloud server for the time body runs, then starts it again.
    ''' </summary>
    Public Sub WithoutServer(body As Action)
        Dim users = Path.Combine(Work, "users.txt")
        m_Server.Kill()
        m_Server.WaitForExit()
        Try
            body()
        Finally
            StartServer(users)
        End Try
    End Sub

    Private Shared Function FindRoot() As String
        Dim dir = Path.GetDirectoryName(GetType(StandIns).Assembly.Location)
        Do Until File.Exists(Path.Combine(dir, "DorleRix.slnx"))
            dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return dir
    End Function

    ''' <summary>
    ''' The demo account holds two models, Tower with a preview image and Bridge without one.
    ''' </summary>
    Public Shared Sub Reset()
        Dim account = Path.Combine(DropboxRoot, "demo-token")
        If Directory.Exists(account) Then Directory.Delete(account, True)
        Directory.CreateDirectory(Path.Combine(account, "ETABS", "Tower", "Structural"))
        Directory.CreateDirectory(Path.Combine(account, "ETABS", "Bridge", "Structural"))
        Using bmp As New Bitmap(4, 4), ms As New MemoryStream
            bmp.Save(ms, Imaging.ImageFormat.Png)
            File.WriteAllText(Path.Combine(account, "ETABS", "Tower", "Structural", "Tower.b64"), Convert.ToBase64String(ms.ToArray()))
        End Using
        Environment.SetEnvironmentVariable("DROPBOX_STANDIN_ALLOCATION", Nothing)
        xAppViewer.UserData = Nothing
        xAppViewer.EventsPublisher = Nothing
        xAppViewer.ProgressBar = Nothing
        xAppViewer.UploadedModels.Clear()
        xAppViewer.ModelNameAndPath = String.Empty
        xAppViewer.SelectedView = eViewType.Grid
        xAppViewer.AppType = eApp.ETABS
        Settings.UserName = String.Empty
        Settings.Password = String.Empty
        Settings.Save()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_Server.HasExited Then m_Server.Kill()
    End Sub
End Class

<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of StandIns)
End Class
