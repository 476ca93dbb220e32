''' <summary>
''' The program's start, where the user picks the ETABS or the SAP2000 uploader.
''' </summary>
<Collection("Program")>
Public Class AppChooserTests
    ''' <summary>
    ''' The injected fixture keeps the cloud server running; Reset restores the shared program state
    ''' so each test starts with nobody signed in.
    ''' </summary>
    Public Sub New(standIns As StandIns)
        StandIns.Reset()
    End Sub

    <Fact>
    Public Sub ChoosingSap2000OpensTheDashboardForSap2000Models()
        Dim driver As New UiDriver
        Dim folder As String = Nothing
        ' Picking SAP2000 and OK leads Main on to the sign-in page, where the second step runs.
        driver.OnForm(Of fAppChooser)(Sub(f)
                                           f.rBtnSAP.Checked = True
                                           f.btnOK.PerformClick()
                                       End Sub)
        driver.OnForm(Of fSignInPage)(Sub(f)
                                           ' This is read while the sign-in page is up, after the
                                           ' chooser has set the app type. Closing the page lets
                                           ' Main return before any dashboard.
                                           folder = xAppViewer.CloudStorageDirectory
                                           f.Close()
                                       End Sub)
        driver.Run(AddressOf Program.Main)
        Assert.Equal(eApp.SAP2000, xAppViewer.AppType)
        Assert.Equal("SAP2000", folder)
        Assert.Equal("sdb", xAppViewer.ModelFileNameExt)
    End Sub

    <Fact>
    Public Sub CancelEndsTheProgram()
        Dim driver As New UiDriver
        Dim signInShown As Boolean = False
        driver.OnForm(Of fAppChooser)(Sub(f) f.btnCancel.PerformClick())
        ' This step runs only if Main goes on past the chooser, so signInShown stays False when
        ' Cancel ends the program.
        driver.OnForm(Of fSignInPage)(Sub(f)
                                           signInShown = True
                                           f.Close()
                                       End Sub)
        driver.Run(AddressOf Program.Main)
        Assert.False(signInShown)
    End Sub
End Class
