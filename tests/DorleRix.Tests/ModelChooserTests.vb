Imports System.Reflection

''' <summary>
''' The dashboard (fModelChooser) of the demo account, signed in as the
''' program does it, on the Dropbox stand-in.
''' </summary>
<Collection("Program")>
Public Class ModelChooserTests
    Public Sub New(standIns As StandIns)
        StandIns.Reset()
    End Sub

    ''' <summary>
    ''' The demo user's Dropbox token names its folder under DropboxRoot. ETABS is the app type
    ''' Reset sets, so folders made here are what the dashboard lists as models.
    ''' </summary>
    Private Shared ReadOnly Property Account As String
        Get
            Return Path.Combine(StandIns.DropboxRoot, "demo-token", "ETABS")
        End Get
    End Property

    ''' <summary>
    ''' Signs in as user and runs the dashboard; steps are added on the driver beforehand.
    ''' </summary>
    Private Shared Sub RunDashboard(driver As UiDriver, Optional user As String = "demo", Optional password As String = "demo123")
        ' SignIn only registers the sign-in page step. With nobody signed in after Reset,
        ' ShowDashBoard shows that page first, and Run returns once ShowDashBoard does.
        SignInTests.SignIn(driver, user, password)
        driver.Run(Sub() Call New xAppViewer().ShowDashBoard())
    End Sub

    ''' <summary>
    ''' Ready once count models are listed and, in grid view, all their tiles are made.
    ''' </summary>
    Friend Shared Function Listed(count As Integer) As Func(Of fModelChooser, Boolean)
        ' This serves as the readiness condition of dashboard steps. Listed(2) holds once
        ' UploadedModels has two entries and, unless list view is selected, FlowLayoutPanel1
        ' yields two tiles, so a step never acts on a half-built grid.
        Return Function(f) xAppViewer.UploadedModels.Count = count AndAlso (xAppViewer.SelectedView = eViewType.List OrElse Tiles(f).Count = count)
    End Function

    Private Shared Function Tiles(f As fModelChooser) As List(Of ctlButton)
        Dim result As New List(Of ctlButton)
        ' Each control in FlowLayoutPanel1 is taken as a group whose first child is a
        ' ctlContainer; its first Count buttons are the model tiles.
        For Each grp As Control In f.FlowLayoutPanel1.Controls
            Dim container = DirectCast(grp.Controls(0), ctlContainer)
            For i As Integer = 0 To container.Count - 1
                result.Add(container.Buttons(i))
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Names come in UploadedModels order, which the tests expect to be alphabetical.
    ''' </summary>
    Private Shared Function ModelNames() As String()
        Return xAppViewer.UploadedModels.Select(Function(m) m.ModelName).ToArray()
    End Function

    <Fact>
    Public Sub TheAccountsModelsAreListedInGridViewWithTheirPreviews()
        Dim driver As New UiDriver
        Dim captions As String() = Nothing
        Dim previewSizes As Size() = Nothing
        ' The condition waits past Listed(2) until the second tile, Tower after Bridge, shows a
        ' 4-pixel-wide image, the 4x4 PNG preview Reset wrote. The step runs only once that
        ' preview is loaded.
        driver.OnForm(Of fModelChooser)(Sub(f)
                                             captions = Tiles(f).Select(Function(t) t.Text).ToArray()
                                             previewSizes = Tiles(f).Select(Function(t) t.BackgroundImage.Size).ToArray()
                                             f.Close()
                                         End Sub, Function(f) Listed(2)(f) AndAlso Tiles(f).Count = 2 AndAlso Tiles(f)(1).BackgroundImage.Width = 4, whenIdle:=True)
        RunDashboard(driver)
        ' Tiles come sorted by name although Reset creates Tower first. Only Tower has a preview,
        ' so Bridge's image must differ from 4x4.
        Assert.Equal({"Bridge", "Tower"}, captions)
        Assert.NotEqual(New Size(4, 4), previewSizes(0))
        Assert.Equal(New Size(4, 4), previewSizes(1))
    End Sub

    ''' <summary>
    ''' The chooser's Load calls Application.Exit. Depending on when Mono closes the form, its
    ''' ShowDialog returns or throws ObjectDisposedException; either way the program ends there.
    ''' </summary>
    Private Shared Sub RunUntilExit(driver As UiDriver, user As String)
        ' The stale and nodbx accounts never reach a usable dashboard, so no closing step is
        ' needed; pw is the password both rows share in the users file.
        Try
            RunDashboard(driver, user, "pw")
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    <Fact>
    Public Sub AnAccountWithoutAWorkingDropboxIsToldSoAndSignedOut()
        Dim stale As New UiDriver
        ' The stale user's reply carries the token revoked-token, which the Dropbox side refuses.
        ' That message is the only one shown, and the saved user name is cleared, which means
        ' signed out.
        RunUntilExit(stale, "stale")
        Assert.Equal({"Invalid Dropbox credentials. Visit ZenleLix Cloud (https://cloud.vendor.example/) and reconfigure your Dropbox account to continue. Application will exit now."}, stale.Messages)
        Assert.Empty(StandIns.Settings.UserName)

        ' Clearing UserData makes the second run start with nobody signed in, so the sign-in page
        ' comes up again for nodbx.
        xAppViewer.UserData = Nothing
        Dim noDropbox As New UiDriver
        ' The nodbx row has an empty token field, so the server's reply lists no available
        ' services.
        RunUntilExit(noDropbox, "nodbx")
        Assert.Equal({"Dropbox is not configured with your ZENLELIX Cloud account. Visit ZenleLix Cloud (https://cloud.vendor.example/) and configure your account to continue."}, noDropbox.Messages)
        Assert.Empty(StandIns.Settings.UserName)
    End Sub

    <Fact>
    Public Sub ChangeViewSwitchesBetweenListAndGrid()
        Dim driver As New UiDriver
        Dim listRows As Integer = -1, gridTiles As Integer = -1
        ' The first click switches grid to list, where the models sit as rows of a DataGridView
        ' inside the panel's single GroupBox; Single throws if that layout differs. The second
        ' click returns to grid, and the tiles are counted again.
        driver.OnForm(Of fModelChooser)(Sub(f)
                                             f.tsbChangeView.PerformClick()
                                             Dim grid = f.TableLayoutPanel1.Controls.OfType(Of GroupBox)().Single().Controls.OfType(Of DataGridView)().Single()
                                             listRows = grid.Rows.Count
                                             f.tsbChangeView.PerformClick()
                                             gridTiles = Tiles(f).Count
                                             f.Close()
                                         End Sub, Listed(2), whenIdle:=True)
        RunDashboard(driver)
        Assert.Equal(2, listRows)
        Assert.Equal(2, gridTiles)
        Assert.Equal(eViewType.Grid, xAppViewer.SelectedView)
    End Sub

    <Fact>
    Public Sub RefreshShowsAModelAddedMeanwhile()
        Dim driver As New UiDriver
        driver.OnForm(Of fModelChooser)(Sub(f)
                                             ' The folder is made after the first listing is in,
                                             ' so only Refresh can bring it into the list. The
                                             ' next step waits for three models before closing.
                                             Directory.CreateDirectory(Path.Combine(Account, "Annex"))
                                             f.tsbRefresh.PerformClick()
                                         End Sub, Listed(2), whenIdle:=True)
        driver.OnForm(Of fModelChooser)(Sub(f) f.Close(), Listed(3), whenIdle:=True)
        RunDashboard(driver)
        Assert.Equal({"Annex", "Bridge", "Tower"}, ModelNames())
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSelectedModelAfterConfirmation()
        Dim driver As New UiDriver
        ' This answer is registered beforehand so the confirmation box gets Yes when Delete asks.
        ' The message is also recorded in driver.Messages.
        driver.Answer("Are you sure you want to delete this model?", "Yes")
        driver.OnForm(Of fModelChooser)(Sub(f)
                                             Dim tower = Tiles(f).Single(Function(t) t.Text = "Tower")
                                             ' Control.OnClick is protected, so it is invoked by
                                             ' reflection on the Tower tile's caption to select
                                             ' that model as a user click would.
                                             GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(tower.miCaption, {EventArgs.Empty})
                                             f.tsbDelete.PerformClick()
                                         End Sub, Listed(2), whenIdle:=True)
        driver.OnForm(Of fModelChooser)(Sub(f) f.Close(), Listed(1), whenIdle:=True)
        RunDashboard(driver)
        Assert.Equal({"Bridge"}, ModelNames())
        ' Delete removes the model's folder from the account, not just its entry in the list.
        Assert.False(Directory.Exists(Path.Combine(Account, "Tower")))
        Assert.Contains("Are you sure you want to delete this model?", driver.Messages)
    End Sub

    <Fact>
    Public Sub AboutShowsTheProgramsNameAndVersion()
        Dim driver As New UiDriver
        Dim title As String = Nothing
        ' About opens fAbout, whose step reads the title. The third step closes the dashboard only
        ' once that title has been read.
        driver.OnForm(Of fModelChooser)(Sub(f) f.tsmiAbout.PerformClick(), Listed(2), whenIdle:=True)
        driver.OnForm(Of fAbout)(Sub(f)
                                      title = f.Label3.Text
                                      f.Close()
                                  End Sub)
        driver.OnForm(Of fModelChooser)(Sub(f) f.Close(), Function(f) title IsNot Nothing, whenIdle:=True)
        RunDashboard(driver)
        Assert.StartsWith("ValneFen v", title)
    End Sub

    <Fact>
    Public Sub HelpAboutAndAccountLinksOpenTheVendorsPagesInTheBrowser()
        ' A stand-in xdg-open on PATH notes what the browser was asked to open.
        Dim bin = Path.Combine(StandIns.Work, "bin")
        ' Every browser open runs the script written below, which appends its argument here as one
        ' line, so the line count tells how many pages were asked for.
        Dim opened = Path.Combine(StandIns.Work, "opened.txt")
        Directory.CreateDirectory(bin)
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & opened & """" & vbLf)
        ' The script must be executable before any click, hence the wait for chmod.
        Process.Start("chmod", "+x " & Path.Combine(bin, "xdg-open")).WaitForExit()
        Dim oldPath = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", bin & ":" & oldPath)
        Try
            Dim driver As New UiDriver
            driver.OnForm(Of fModelChooser)(Sub(f)
                                                 ' Four menu items each open one page; About then
                                                 ' opens fAbout, whose link makes the fifth.
                                                 f.tsmiAccountSettings.PerformClick()
                                                 f.tsmiFAQs.PerformClick()
                                                 f.tsmiZENLELIXOnTheWeb.PerformClick()
                                                 f.tsmiFeedback.PerformClick()
                                                 f.tsmiAbout.PerformClick()
                                             End Sub, Listed(2), whenIdle:=True)
            driver.OnForm(Of fAbout)(Sub(f)
                                          ' LinkLabel.OnLinkClicked is protected, so it is invoked
                                          ' by reflection with the label's first link to act as a
                                          ' click on it.
                                          GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f.lblWebLink, {New LinkLabelLinkClickedEventArgs(f.lblWebLink.Links(0))})
                                          f.Close()
                                      End Sub)
            driver.OnForm(Of fModelChooser)(Sub(f) f.Close(), Function(f) File.Exists(opened) AndAlso File.ReadAllLines(opened).Length = 5, whenIdle:=True)
            RunDashboard(driver)
        Finally
            ' PATH is restored in Finally so later tests in the same process do not keep the
            ' script first on PATH.
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
        ' Each click starts its own process, so the order they write in may differ.
        Assert.Equal({"http://www.vendor-site.example", "https://cloud.vendor.example/faq", "https://cloud.vendor.example/feedback", "https://cloud.vendor.example/user", "https://www.vendor.example"},
                     File.ReadAllLines(opened).OrderBy(Function(l) l, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub LogoutClearsTheSavedCredentialsAndExitKeepsThem()
        Dim exitDriver As New UiDriver
        ' Exit closes the dashboard but leaves the saved credentials, so the user name is still
        ' demo afterwards.
        exitDriver.OnForm(Of fModelChooser)(Sub(f) f.tsbExit.PerformClick(), Listed(2), whenIdle:=True)
        RunDashboard(exitDriver)
        Assert.Equal("demo", StandIns.Settings.UserName)

        ' No sign-in step is registered for this run. With UserData cleared, the sign-in page
        ' fills itself from the credentials Exit kept and signs in, then Logout clears them; Run
        ' is called directly because RunDashboard would type credentials in.
        xAppViewer.UserData = Nothing
        Dim logoutDriver As New UiDriver
        logoutDriver.OnForm(Of fModelChooser)(Sub(f) f.tsmiLogout.PerformClick(), Listed(2), whenIdle:=True)
        logoutDriver.Run(Sub() Call New xAppViewer().ShowDashBoard())
        Assert.Empty(StandIns.Settings.UserName)
        Assert.Empty(StandIns.Settings.Password)
    End Sub
End Class
