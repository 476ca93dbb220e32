''' <summary>
''' Job 2: signing in to the cloud account through fSignInPage, as the dashboard opens it.
''' </summary>
<Collection("Program")>
Public Class SignInTests
    Public Sub New(standIns As StandIns)
        StandIns.Reset()
    End Sub

    Private Shared Sub SignIn(driver As UiDriver, user As String, password As String)
        driver.OnForm(Of fSignInPage)(Sub(f)
                                           f.txtUserName.Text = user
                                           f.txtPassword.Text = password
                                           f.btnSignIn.PerformClick()
                                       End Sub)
    End Sub

    <Fact>
    Public Sub GoodCredentialsOpenTheModelChooserAndAreSaved()
        Dim driver As New UiDriver
        Dim opened As Boolean = False
        SignIn(driver, "demo", "demo123")
        driver.OnForm(Of fModelChooser)(Sub(f)
                                             opened = True
                                             f.Close()
                                         End Sub)
        driver.Run(Sub() Call New xAppViewer().ShowDashBoard())
        Assert.True(opened)
        Assert.Equal("demo", StandIns.Settings.UserName)
        Assert.NotEqual("demo123", StandIns.Settings.Password)
        Assert.NotEmpty(StandIns.Settings.Password)
    End Sub
End Class
