''' <summary>
''' Progress window driven by a long-running caller: SetProgressMaxValue sizes the bar,
''' IncrementProgress shows a message and either jumps to a given value or steps by one, and
''' ProgressCompleted fills the bar. Once the bar is at its maximum, the next increment resets it to
''' zero instead. The button only sets Cancel, which the caller has to poll.
''' </summary>
Public Class fDetailingProgress

    Public Property Cancel As Boolean

    Public Sub SetProgressMaxValue(inValue As Integer)
        pgMain.Maximum = inValue

    End Sub
    Public Sub IncrementProgress(inMessge As String, Optional inIncrementVal As Integer = -1)
        lblMessage.Text = inMessge
        If pgMain.Value <> pgMain.Maximum Then
            If inIncrementVal <> -1 Then
                Me.pgMain.Value = inIncrementVal
            Else
                Me.pgMain.Value += 1
            End If
        Else
            If pgMain.Value >= pgMain.Maximum Then
                pgMain.Value = 0
            End If
            Return
        End If

    End Sub

    Public Sub ProgressCompleted()
        pgMain.Value = pgMain.Maximum
    End Sub
    Public Sub UpdateTitle(inTitle As String)
        Me.Text = inTitle

    End Sub
    Private Sub btnProgress_Click(sender As Object, e As EventArgs) Handles btnProgress.Click
        Cancel = True
    End Sub

    Private Sub fDetailingProgress_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblMessage.Text = ""
    End Sub
End Class
