''' <summary>
''' One row of fProgressControl: the task's label and its state, which TaskCompleted sets from the
''' task's outcome.
''' </summary>
Public Class ctrlProgess
    Inherits UserControl

    Private lblTask As New Label
    Private lblStatus As New Label

    Public ReadOnly Property AssociatedTask As eGeometry

    Public Sub New(inTask As eGeometry, inLabel As String)
        AssociatedTask = inTask
        Me.Size = New Size(350, 22)
        lblTask.Text = inLabel
        lblTask.Location = New Point(3, 3)
        lblTask.Size = New Size(240, 17)
        lblStatus.Text = "Processing..."
        lblStatus.Location = New Point(246, 3)
        lblStatus.Size = New Size(100, 17)
        Me.Controls.Add(lblTask)
        Me.Controls.Add(lblStatus)
    End Sub

    Public Sub TaskCompleted(inReason As eMessageType)
        Select Case inReason
            Case eMessageType.OK
                lblStatus.Text = "Done"
            Case eMessageType.Warning
                lblStatus.Text = "Warning"
            Case eMessageType.UserActionCrical
                lblStatus.Text = "Cancelled"
            Case Else
                lblStatus.Text = "Failed"
        End Select
    End Sub

End Class
