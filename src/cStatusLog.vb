''' <summary>
''' Collects distinct status messages for one file path and reduces them to a single outcome
''' message. AddMessage ignores empty text and any text already in the list, compared with exact,
''' case-sensitive Equals, so the later counts cover distinct messages only. FinalOutCome tallies
''' the messages by type, using each MsgType as an index into a six-slot array. It then picks one
''' result by priority: a critical error first, worded according to xAppViewer.AppType; then
''' warnings; then user termination; otherwise the completed message with type OK. For example, two
''' distinct warnings and no critical error give "Process completed, with 2 warnings.", while a
''' single warning gives the singular "warning."
''' </summary>
Public Class cStatusLog

    Public FilePath As String
    Public Messeges As List(Of cImportMessage)

    Public Sub New(ByVal inPath As String)
        FilePath = inPath
        Me.Messeges = New List(Of cImportMessage)
    End Sub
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
        Dim countByType(5) As Integer

        For i As Integer = 0 To Messeges.Count - 1
            countByType(Messeges(i).MsgType) += 1
        Next
        If countByType(eMessageType.CricalError) > 0 Then

            Select Case xAppViewer.AppType
                Case eApp.ETABS
                    ret.Message = xMessages.FailedToExtractData & vbNewLine & xMessages.ContactZenleLixETABS
                Case eApp.SAP2000
                    ret.Message = xMessages.FailedToExtractData & vbNewLine & xMessages.ContactZenleLixSAP2000
                Case Else
                    ret.Message = xMessages.FailedToExtractData
            End Select


            ret.MsgType = eMessageType.CricalError
        ElseIf countByType(eMessageType.Warning) > 0 Then
            If countByType(eMessageType.Warning) > 1 Then
                ret.Message = "Process completed, with " & countByType(eMessageType.Warning) & " warnings."
            Else
                ret.Message = "Process completed, with " & countByType(eMessageType.Warning) & " warning."

            End If
            ret.MsgType = eMessageType.Warning
        ElseIf countByType(eMessageType.UserActionCrical) > 0 Then
            ret.Message = xMessages.UserTerminatedProcess
            ret.MsgType = eMessageType.UserActionCrical
        Else
            ret.Message = xMessages.ProcessCompleted
            ret.MsgType = eMessageType.OK
        End If
        Return ret

    End Function

End Class
