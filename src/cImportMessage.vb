''' <summary>
''' Holds one status message's text and its eMessageType severity.
''' </summary>
Public Class cImportMessage
   
    Public Message As String
    Public MsgType As eMessageType


End Class
