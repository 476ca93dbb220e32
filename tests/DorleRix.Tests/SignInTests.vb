''' <summary>
''' Signing in to the cloud account through fSignInPage, as the dashboard opens it.
''' </summary>
<Collection("Program")>
Public Class SignInTests
    ''' <summary>
    ''' The fixture is kept so the last test can stop and restart the cloud server through
    ''' WithoutServer.
    ''' </summary>
    Private ReadOnly m_StandIns As StandIns

    Public Sub New(standIns As StandIns)
        m_StandIns = standIns
        StandIns.Reset()
    End Sub

    ''' <summary>
    ''' This only registers a step, which fills both boxes and clicks Sign In when the page shows.
    ''' ModelChooserTests signs in through it too.
    ''' </summary>
    Friend Shared Sub SignIn(driver As UiDriver, user As String, password As String)
        driver.OnForm(Of fSignInPage)(Sub(f)
                                           f.txtUserName.Text = user
                                           f.txtPassword.Text = password
                                           f.btnSignIn.PerformClick()
                                       End Sub)
    End Sub

    ''' <summary>
    ''' Runs the dashboard, closing the model chooser once it lists the models; True when it showed.
    ''' </summary>
    Private Shared Function ChooserOpens(driver As UiDriver) As Boolean
        ' opened stays False when the sign-in page closes without signing in, since the chooser
        ' step then never runs.
        Dim opened As Boolean = False
        ' Closed once the listing is in, so that no answer arrives for a closed form.
        driver.OnForm(Of fModelChooser)(Sub(f)
                                             opened = True
                                             f.Close()
                                         End Sub, ModelChooserTests.Listed(2), whenIdle:=True)
        driver.Run(Sub() Call New xAppViewer().ShowDashBoard())
        Return opened
    End Function

    <Fact>
    Public Sub GoodCredentialsOpenTheModelChooserAndSignInByThemselvesNextTime()
        Dim driver As New UiDriver
        SignIn(driver, "demo", "demo123")
        Assert.True(ChooserOpens(driver))
        Assert.Equal("demo", StandIns.Settings.UserName)
        ' The saved password must be present but not stored as typed.
        Assert.NotEqual("demo123", StandIns.Settings.Password)
        Assert.NotEmpty(StandIns.Settings.Password)

        ' The next start: nobody signed in yet, the saved credentials fill the page and sign in.
        xAppViewer.UserData = Nothing
        ' This driver has no sign-in step, so the chooser opens only if the saved credentials sign
        ' in by themselves. UserID 1 comes from the demo row of the users file.
        Assert.True(ChooserOpens(New UiDriver))
        Assert.Equal("1", xAppViewer.UserData.UserInfo.UserID)
    End Sub

    ''' <summary>
    ''' A wrong password, then a sign-in that the server fails: each attempt shows its own outcome.
    ''' </summary>
    <Fact>
    Public Sub AWrongPasswordShowsTheServersMessageAndStaysOnThePage()
        Dim driver As New UiDriver
        ' The URL is kept to restore this shared setting, which also gives the server its address.
        Dim url = StandIns.Settings.ZenleLixCloudURL
        SignIn(driver, "demo", "wrong")
        ' This step runs once the refusal of the wrong password is shown and the button is enabled
        ' again. It then moves the address to a path under it that the server does not serve, so
        ' the server answers 404.
        driver.OnForm(Of fSignInPage)(Sub(f)
                                           StandIns.Settings("ZenleLixCloudURL") = url & "elsewhere/"
                                           f.btnSignIn.PerformClick()
                                       End Sub, Function(f) driver.Messages.Count = 1 AndAlso f.btnSignIn.Enabled)
        ' The second message is the failed sign-in; closing the page then ends the run with no
        ' chooser.
        driver.OnForm(Of fSignInPage)(Sub(f) f.Close(), Function(f) driver.Messages.Count = 2 AndAlso f.btnSignIn.Enabled)
        Try
            Assert.False(ChooserOpens(driver))
        Finally
            ' The URL is restored in Finally because every test shares this setting.
            StandIns.Settings("ZenleLixCloudURL") = url
        End Try
        Assert.Equal("Invalid user name or password.", driver.Messages(0))
        Assert.StartsWith("Failed to log in.", driver.Messages(1))
        Assert.Contains("404", driver.Messages(1))
        ' Neither failed attempt saves credentials.
        Assert.Empty(StandIns.Settings.UserName)
    End Sub

    <Fact>
    Public Sub AnEmptyFieldIsFlaggedAndNothingIsSent()
        Dim driver As New UiDriver
        Dim userError As String = Nothing, passwordError As String = Nothing
        driver.OnForm(Of fSignInPage)(Sub(f)
                                           ' The first click, with both boxes empty, flags the
                                           ' user name; once the user name is filled, the next
                                           ' click flags the password.
                                           f.btnSignIn.PerformClick()
                                           userError = f.ErrorProvider1.GetError(f.txtUserName)
                                           f.txtUserName.Text = "demo"
                                           f.btnSignIn.PerformClick()
                                           passwordError = f.ErrorProvider1.GetError(f.txtPassword)
                                           f.Close()
                                       End Sub)
        Assert.False(ChooserOpens(driver))
        Assert.Equal("Please enter your user name.", userError)
        Assert.Equal("Please enter your password.", passwordError)
        Assert.Null(xAppViewer.UserData)
    End Sub

    <Fact>
    Public Sub WithoutTheCloudServerTheUserIsToldOfLimitedConnectivity()
        Dim driver As New UiDriver
        ' opened starts True so the assertion fails if the body never ran.
        Dim opened As Boolean = True
        ' The server is killed for the body and started again afterwards, so the sign-in request
        ' finds no one listening.
        m_StandIns.WithoutServer(Sub() opened = ChooserOpens(driver))
        Assert.False(opened)
        Assert.Equal({"Limited or no connectivity. Please check the internet connection."}, driver.Messages)
    End Sub
End Class
