''' <summary>
''' Sends status text to the shared events publisher held on xAppViewer and creates that publisher
''' on first use. The text is broadcast only when inBroadcast is True, which is the default.
''' Afterwards Application.DoEvents lets the interface repaint during long work on the UI thread.
''' GetLogger creates one shared cLogger lazily and returns it on each later call. Exceptions raised
''' inside WriteLog are caught there and never reach the caller.
''' </summary>
Public Class cLogger

#Region " Instance Objects "
    Private Shared _myLogger As cLogger

#End Region

    Public Function GetLogger() As cLogger

        If _myLogger Is Nothing Then
            _myLogger = New cLogger
        End If
        Return _myLogger

    End Function

    Public Sub WriteLog(ByVal inMessage As String, _
                        Optional ByVal inLogType As eLogType = eLogType.Info, _
                        Optional ByVal inBroadcast As Boolean = True, _
                        Optional ByVal inBroadcastToCloud As Boolean = False)
        Try
            If xAppViewer.EventsPublisher Is Nothing Then
                xAppViewer.EventsPublisher = New cEventsPublisher
            End If
            Select Case inLogType
                Case eLogType.Debug

                Case eLogType.Error

                Case eLogType.Fatal

                Case eLogType.Info

                Case eLogType.Warn

            End Select
            If inBroadcast Then
                xAppViewer.EventsPublisher.BroadCastMessage(inMessage)
            End If

            Application.DoEvents()
        Catch ex As Exception

        End Try
    End Sub

End Class
