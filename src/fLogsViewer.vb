''' <summary>
''' Shows the messages of a cStatusLog in a grid, with one row per message holding an icon key and
''' the text. The constructor keeps the log, and the Load handler replays each entry through
''' AddMessage in order. AddMessage can also be called later to append more rows.
''' </summary>
Public Class fLogsViewer

    Private m_Logs As cStatusLog = Nothing

    Sub New(inMessages As cStatusLog)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        m_Logs = inMessages
    End Sub

    Private Sub fLogsViewer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        For i As Integer = 0 To m_Logs.Messeges.Count - 1 Step 1
            Dim inMsg As cImportMessage = m_Logs.Messeges.Item(i)
            Me.AddMessage(inMsg.Message, inMsg.MsgType)
        Next
    End Sub

    Public Sub AddMessage(inMessage As String, inMessageType As eMessageType)
        Try
            ' Nothing or empty text adds no row.
            If (Not String.IsNullOrEmpty(inMessage)) Then
                ' Create Message
                Dim newMessageImageKey As String = String.Empty

                Select Case inMessageType
                    Case eMessageType.Warning : newMessageImageKey = "Warning"
                    Case eMessageType.CricalError : newMessageImageKey = "Error"
                    Case Else : newMessageImageKey = "Info"
                End Select

                ' Add the message
                Me.DataGridView1.Rows.Add(newMessageImageKey, inMessage)

                ' verify scroll
                If (Me.DataGridView1.FirstDisplayedScrollingRowIndex <> -1) Then
                    ' Jumps to the newest row only when the grid already shows a scrolling row,
                    ' since -1 means none is displayed yet.
                    Me.DataGridView1.FirstDisplayedScrollingRowIndex = (Me.DataGridView1.Rows.Count - 1)
                End If

                ' Log form
                Application.DoEvents()
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
