''' <summary>
''' Shows the outcome of an extraction: the final message above the list of status messages, in
''' fLogsViewer.
''' </summary>
Public Class ErrorBox

    Public Shared Sub Show(inCaption As String, inMessage As String, inLog As cStatusLog, inIcon As Icon)
        Using dlg As New fLogsViewer(inLog)
            dlg.Text = inCaption
            dlg.Icon = inIcon
            dlg.GroupBox1.Text = inMessage
            dlg.ShowDialog()
        End Using
    End Sub

End Class
