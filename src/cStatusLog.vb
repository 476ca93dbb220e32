''' <summary>
''' Collects distinct, non-empty status messages for one file and reduces them to a single outcome.
''' </summary>
Public Class cStatusLog

    Public FilePath As String
    Public Messeges As List(Of cImportMessage)

    Public Sub New(ByVal inPath As String)
        FilePath = inPath
        Me.Messeges = New List(Of cImportMessage)
    End Sub
    ''' <summary>
    ''' Null or empty text is ignored. Text matching an existing message exactly and
    ''' case-sensitively is dropped even if its type differs, so the first type wins.
    ''' </summary>
    Public Sub AddMessage(ByVal intext As String,
                          ByVal inType As eMessageType)

        If String.IsNullOrEmpty(intext) Then
            Return
        End If

        For Each msg As cImportMessage In Messeges
            If msg.Message.Equals(intext) Then
                Return
            End If
        Next
        Messeges.Add(New cImportMessage With {.Message = intext, .MsgType = inType})

    End Sub
    Public Function FinalOutCome() As cImportMessage

        Dim ret As New cImportMessage
        ' Six slots, indexes 0 to 5. Every eMessageType value counted must fall in that range, or
        ' the increment throws.
        Dim tempArray(5) As Integer

        For i As Integer = 0 To Messeges.Count - 1
            tempArray(Messeges(i).MsgType) += 1
        Next
        ' Priority is critical error, then warning, then user termination, then OK. For example, 1
        ' critical error and 3 warnings yields only the critical message.
        If tempArray(eMessageType.CricalError) > 0 Then

            Select Case xAppViewer.AppType
                Case eApp.ETABS
                    ret.Message = "Could not extract data." & vbNewLine & "Please contact ZenleLix. You may send the ETABS model and the log files to ZenleLix in identifying the problem."
                Case eApp.SAP2000
                    ret.Message = "Could not extract data." & vbNewLine & "Please contact ZenleLix. You may send the SAP2000 model and the log files to ZenleLix in identifying the problem."
                Case Else
                    ret.Message = "Could not extract data."
            End Select


            ret.MsgType = eMessageType.CricalError
        ElseIf tempArray(eMessageType.Warning) > 0 Then
            ' For example, 1 gives "1 warning." and 3 gives "3 warnings."
            If tempArray(eMessageType.Warning) > 1 Then
                ret.Message = "Process completed, with " & tempArray(eMessageType.Warning) & " warnings."
            Else
                ret.Message = "Process completed, with " & tempArray(eMessageType.Warning) & " warning."

            End If
            ret.MsgType = eMessageType.Warning
        ElseIf tempArray(eMessageType.UserActionCrical) > 0 Then
            ret.Message = "User terminated the process. "
            ret.MsgType = eMessageType.UserActionCrical
        Else
            ret.Message = "Process completed."
            ret.MsgType = eMessageType.OK
        End If
        Return ret

    End Function

End Class
