''' <summary>
''' Dialog for choosing what to upload for a model. On load it fills its controls from the shared
''' xAppViewer.UploadOptions. OK checks the name and looks for an existing uploaded model with the
''' same name, ignoring case. If one exists and the user confirms, a cDropboxManager deletes it, and
''' its ItemDeleted event calls FileOperation_Result, which runs CollectData. CollectData writes the
''' controls back into the same UploadOptions object and closes the dialog with OK. The key handlers
''' track Shift so that shift-clicking checks a range of load cases.
''' </summary>
Public Class fUploadOptions
    Private m_Shift As Boolean
    Private m_Control As Boolean
    ''' <summary>
    ''' Index of the last selected load case. It is the anchor for a shift-click range.
    ''' </summary>
    Private m_Index As Integer

    Private Sub fUploadOptions_Load(sender As Object, e As EventArgs) Handles Me.Load
        PopulateData()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim modelName As String = String.Empty
        ' Clears any earlier error so a corrected name no longer shows it.
        ErrorProvider1.SetError(txtModelName, "")
        If String.IsNullOrWhiteSpace(txtModelName.Text) Then
            ErrorProvider1.SetError(txtModelName, "Name cannot be empty.")
            Exit Sub
        Else
            modelName = txtModelName.Text.Trim
            'Check if a model with the same name already exists or not
            If xAppViewer.UploadedModels IsNot Nothing AndAlso xAppViewer.UploadedModels.Count >= 0 Then
                ' Names are compared in lower case, so "Tower" matches an existing "tower".
                Dim Item As cCloudModelInfo = xAppViewer.UploadedModels.Find(Function(x) x.ModelName.ToLower.Equals(modelName.ToLower))
                If Item IsNot Nothing Then
                    ' Answering No leaves the dialog open with nothing collected, so the user can
                    ' enter another name. On Yes the data is collected once the old model is deleted.
                    If MessageBox.Show(xMessages.ModelAlreadyExist, xAppViewer.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                        Try

                            DeleteExistingModel(Item.ModelPath)

                        Catch ex As Exception
                            ' A failure is only logged and the dialog stays open.
                            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                        End Try
                    End If
                Else
                    CollectData()
                End If
            End If
        End If
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub lstbLoadCases_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles lstbLoadCases.KeyDown
        'tells if control or shift is pressed
        m_Control = e.Control
        ' These flags are read by SelectedIndexChanged, which fires after KeyDown.
        m_Shift = e.Shift
    End Sub
    Private Sub lstbLoadCases_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles lstbLoadCases.KeyUp
        'resets variables when key is no longer pressed
        m_Control = False
        m_Shift = False
    End Sub
    Private Sub lstbLoadCases_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstbLoadCases.SelectedIndexChanged
        If m_Shift Then
            Dim index As Integer = Me.lstbLoadCases.SelectedIndex
            Dim direct As Integer = 1

            ' Example: anchor 2 and click 5 gives a step of -1 and checks 5, 4, 3 and 2. With
            ' anchor 2 and click 1 it checks 1 and 2.
            If index > m_Index Then
                direct = -1
            End If

            For i As Integer = index To m_Index Step direct
                lstbLoadCases.SetItemChecked(i, True)
            Next

        End If
        ' Updated on every change, so the next shift-click ranges from this item.
        m_Index = lstbLoadCases.SelectedIndex
    End Sub
    Private Sub CollectData()
        ' Invoke runs the method on the UI thread when it is called from another thread, such as
        ' the delete callback.
        If Me.InvokeRequired = True Then
            Me.Invoke(Sub() CollectData())
        Else
            Dim modelName As String = txtModelName.Text.Trim
            If xAppViewer.UploadOptions Is Nothing Then
                xAppViewer.UploadOptions = New cUploadOptions
            End If

            xAppViewer.UploadOptions.ModelName = modelName
            xAppViewer.UploadOptions.ModelDescription = txtModelDescription.Text.Trim
            xAppViewer.UploadOptions.Grids = ckbGrid.Checked
            xAppViewer.UploadOptions.AreaObjects = ckAreaObjects.Checked
            xAppViewer.UploadOptions.ModeShapes = ckbModeShapes.Checked
            xAppViewer.UploadOptions.JointDisplacement = ckbJoinDis.Checked
            xAppViewer.UploadOptions.JointReaction = ckbJointReaction.Checked
            xAppViewer.UploadOptions.FrameForces = ckbFrameForces.Checked
            ' A new list replaces the earlier selection, in the order of the checked items.
            xAppViewer.UploadOptions.SelectedLoadCases = New List(Of String)
            For i As Integer = 0 To lstbLoadCases.CheckedItems.Count - 1
                xAppViewer.UploadOptions.SelectedLoadCases.Add(lstbLoadCases.CheckedItems(i).ToString)
            Next

            'Set DialogResult to OK
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            ' Close is needed because the form may be shown with DialogResult already OK.
            Me.Close()
        End If

    End Sub
    Private Sub PopulateData()
        Dim oUploadOption As cUploadOptions = xAppViewer.UploadOptions
        If oUploadOption IsNot Nothing Then
            If oUploadOption.AvailableLoadCases IsNot Nothing Then
                For index As Integer = 0 To oUploadOption.AvailableLoadCases.Count - 1
                    lstbLoadCases.Items.Add(oUploadOption.AvailableLoadCases(index))
                Next
            End If

            ' The name is taken from xAppViewer.ModelName, not from the stored options.
            txtModelName.Text = xAppViewer.ModelName
            ckbGrid.Checked = oUploadOption.Grids
            ckAreaObjects.Checked = oUploadOption.AreaObjects
            ckbModeShapes.Checked = oUploadOption.ModeShapes
            ckbJoinDis.Checked = oUploadOption.JointDisplacement
            ckbJointReaction.Checked = oUploadOption.JointReaction
            ckbFrameForces.Checked = oUploadOption.FrameForces
            For selCount As Integer = 0 To oUploadOption.SelectedLoadCases.Count - 1
                ' Stored selections that are not among the available load cases get -1 and are
                ' skipped.
                Dim index As Integer = lstbLoadCases.Items.IndexOf(oUploadOption.SelectedLoadCases(selCount))
                If index <> -1 Then
                    lstbLoadCases.SetItemChecked(index, True)
                End If
            Next

        End If
    End Sub
    Private Sub DeleteExistingModel(inPath As Object)
        Try
            Dim OnlineService As cAvailableCloudService = cCommon.GetConfiguredService(xAppViewer.SelectedCloud)
            Dim FileOperation As New cDropboxManager
            ' This handler is the only path to CollectData after a delete.
            AddHandler FileOperation.ItemDeleted, AddressOf FileOperation_Result
            ' The delete uses the token of the configured cloud service.
            FileOperation.DeleteDropboxItem(inPath.ToString, OnlineService.CliendToken)

        Catch ex As Exception
            ' This shows the error as well as logging it, unlike the handler in btnOK_Click.
            xAppViewer.HandleException(xMessages.FailedToDeleteModel, ex, eExceptionActions.ShowMessageAndLog, eExceptionLevels.None, Nothing, False)
        End Try
    End Sub
    Private Sub FileOperation_Result(inStatus As Boolean, inMessage As String)
        Try
            ' On a failed delete the message is shown and nothing is collected, so the dialog
            ' stays open.
            If inStatus Then
                CollectData()
            Else
                cCommon.ShowMessage(inMessage, xAppViewer.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
        End Try
    End Sub

End Class
