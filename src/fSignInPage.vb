' Drives the sign-in dialog. It validates the two text boxes and checks connectivity, then
' authenticates on a BackgroundWorker while the inputs are disabled and a progress indicator
' shows. On success the completed handler saves the user name and a DPAPI-protected password in
' My.Settings and closes the dialog with DialogResult.OK. On failure it reports the error and
' re-enables the inputs. When a saved user name exists, Load restores both values and starts
' sign-in at once.
Imports System.Security.Cryptography
Public Class fSignInPage

    Private Sub btnSignIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSignIn.Click

        If Not ValidateInput() Then Return

        Try
            ' Connectivity is checked before any control is disabled, so this early return leaves
            ' the form usable.
            If Not cCommon.CheckInternetAvailability() Then
                MessageBox.Show(xMessages.LimitedConnectivity, xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Return
            End If

            txtUserName.Enabled = False
            txtPassword.Enabled = False
            pcProgressbar.Visible = True
            btnSignIn.Enabled = False
            ' RunWorkerAsync throws while the worker is busy, and disabling the button first keeps
            ' a second click from starting it again.
            BackgroundWorker1.RunWorkerAsync()

        Catch ex As Exception
            xAppViewer.HandleException(xMessages.ErroOccurredDuringAuthentication, ex, eExceptionActions.ShowMessageAndLog, eExceptionLevels.Serious, Nothing, False)
        End Try


    End Sub
    ''' <summary>
    ''' Clears earlier errors first and then flags only the first empty field, so a missing user
    ''' name hides a missing password until the next attempt.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        Dim ret As Boolean = True
        ErrorProvider1.SetError(txtUserName, "")
        ErrorProvider1.SetError(txtPassword, "")

        If String.IsNullOrEmpty(txtUserName.Text) Then
            ErrorProvider1.SetError(txtUserName, xMessages.UserNameMissing)

            ret = False
        ElseIf String.IsNullOrEmpty(txtPassword.Text) Then
            ErrorProvider1.SetError(txtPassword, xMessages.PasswordMissing)

            ret = False
        End If

        Return ret
    End Function
    ''' <summary>
    ''' Runs on the worker thread. The result goes to xAppViewer.UserData, which the completed
    ''' handler reads. When authentication throws, the error goes on to the completed handler.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            ' Both values are trimmed before they are sent, so spaces typed around them do not
            ' reach authentication.
            xAppViewer.UserData = xAppViewer.CloudManager.AuthenticateUser(txtUserName.Text.Trim, txtPassword.Text.Trim)
        Catch ex As Exception
            Throw
        End Try

    End Sub
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Try
            ' Rethrowing the worker's error sends it to the same Catch that reports login
            ' failures. The Finally re-enables the inputs on every path, including success just
            ' before the form closes.
            If e.Error IsNot Nothing Then Throw e.Error
            ' A False isValidated is a rejection, not an exception: the returned error text is
            ' shown and the dialog stays open for another try.
            If Not xAppViewer.UserData.isValidated Then
                MessageBox.Show(xAppViewer.UserData.ZenleLixError, xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Else
                My.Settings.UserName = txtUserName.Text
                My.Settings.Password = ProtectPassword(txtPassword.Text.Trim)
                My.Settings.Save()
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If

        Catch ex As Exception
            xAppViewer.HandleException(xMessages.FailedToLogin, ex, eExceptionActions.ShowMessageAndLog, eExceptionLevels.Serious, "", False)
        Finally
            txtUserName.Enabled = True
            txtPassword.Enabled = True
            pcProgressbar.Visible = False
            btnSignIn.Enabled = True
        End Try
    End Sub

    Private Sub fSignInPage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Text = xAppViewer.ApplicationName
        If Not String.IsNullOrEmpty(My.Settings.UserName) Then
            txtUserName.Text = My.Settings.UserName
            txtPassword.Text = UnprotectPassword(My.Settings.Password)
            ' Called directly: the form is not visible yet, so PerformClick would do nothing.
            btnSignIn_Click(btnSignIn, EventArgs.Empty)
        End If

    End Sub

    Private Shared Function ProtectPassword(ByVal plain As String) As String
        Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(plain)
        ' ProtectedData.Protect with CurrentUser scope ties the ciphertext to this Windows
        ' account, and Base64 lets the bytes be stored as a setting string.
        Return Convert.ToBase64String(ProtectedData.Protect(data, Nothing, DataProtectionScope.CurrentUser))
    End Function

    Private Shared Function UnprotectPassword(ByVal stored As String) As String
        If String.IsNullOrEmpty(stored) Then Return stored
        ' Values that are not Base64, or that cannot be decrypted under this account, come back
        ' unchanged, so a setting holding plain text still fills the password box.
        Try
            Dim data As Byte() = ProtectedData.Unprotect(Convert.FromBase64String(stored), Nothing, DataProtectionScope.CurrentUser)
            Return System.Text.Encoding.UTF8.GetString(data)
        Catch ex As FormatException
            Return stored
        Catch ex As CryptographicException
            Return stored
        End Try
    End Function
    Private Sub SimulateProgressBar()
        ' Shows a new progress form and registers one entry for each of seven geometry stages.
        xAppViewer.ProgressBar = New fProgressControl
        xAppViewer.ProgressBar.Show()
        xAppViewer.ProgressBar.Add(eGeometry.AREAOBJECTS)
        xAppViewer.ProgressBar.Add(eGeometry.FRAMES)
        xAppViewer.ProgressBar.Add(eGeometry.GRIDS)
        xAppViewer.ProgressBar.Add(eGeometry.Joints)
        xAppViewer.ProgressBar.Add(eGeometry.RESULTS)
        xAppViewer.ProgressBar.Add(eGeometry.STORY)
        xAppViewer.ProgressBar.Add(eGeometry.STORYINFO)
    End Sub

    Private Sub lnkForgotPassword_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkForgotPassword.LinkClicked
        ' Opens the password-reset page in the default browser.
        cCommon.OpenInBrowser("https://cloud.vendor.example/user/password")
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        ' Opens the registration page in the default browser.
        cCommon.OpenInBrowser("https://cloud.vendor.example/user/register")
    End Sub
End Class
