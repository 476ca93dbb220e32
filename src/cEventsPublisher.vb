''' <summary>
''' Carries application-wide notices to the forms that subscribe: status text for the status bar,
''' the cloud connection state, and which model panel holds the selection.
''' </summary>
Public Class cEventsPublisher

    Public Event ReportProgress(inMessage As String)
    Public Event ReportCloudConnection(inStatus As Boolean)
    Public Event ReportModelSelected(sender As Object)

    Public Sub BroadCastMessage(inMessage As String)
        RaiseEvent ReportProgress(inMessage)
    End Sub

    Public Sub BroadCastCloudConnection(inStatus As Boolean)
        RaiseEvent ReportCloudConnection(inStatus)
    End Sub

    ''' <summary>
    ''' sender is the panel that now holds the selection; the other panels clear theirs.
    ''' </summary>
    Public Sub ReportModelSelectionStatus(sender As Object)
        RaiseEvent ReportModelSelected(sender)
    End Sub

End Class
