Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the program's code on a UI thread of its own under Xvfb and plays the user: every 100 ms
''' it looks at the open forms and applies the first rule that fits. Message boxes without a rule
''' are answered with their first button. Every message box text is kept in Messages.
''' </summary>
Friend Class UiDriver
    Private ReadOnly m_Rules As New List(Of Func(Of Form, Boolean))
    Private ReadOnly m_Seen As New HashSet(Of Form)
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Errors As New List(Of Exception)

    ''' <summary>
    ''' Once a shown form of type T is visible, act runs on it once.
    ''' </summary>
    Public Sub OnForm(Of T As Form)(act As Action(Of T))
        Dim done As Boolean = False
        m_Rules.Add(Function(f)
                        If done OrElse Not TypeOf f Is T Then Return False
                        done = True
                        act(DirectCast(f, T))
                        Return True
                    End Function)
    End Sub

    ''' <summary>
    ''' A message box whose text contains textPart is answered with the button named answer.
    ''' </summary>
    Public Sub Answer(textPart As String, answer As String)
        m_Rules.Add(Function(f)
                        If Not IsMessageBox(f) OrElse Not MessageText(f).Contains(textPart) Then Return False
                        Click(f, answer)
                        Return True
                    End Function)
    End Sub

    Public Shared Function IsMessageBox(f As Form) As Boolean
        Return f.GetType().Name = "MessageBoxForm"
    End Function

    Public Shared Function MessageText(f As Form) As String
        Return CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
    End Function

    ''' <summary>
    ''' Clicks the message box button whose text, without the mnemonic, is answer; "" takes the first.
    ''' </summary>
    Public Shared Sub Click(f As Form, answer As String)
        Dim buttons = DirectCast(f.GetType().GetField("buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Button())
        For Each b In buttons
            If b IsNot Nothing AndAlso (answer = "" OrElse b.Text.Replace("&", "") = answer) Then
                b.PerformClick()
                Return
            End If
        Next
        Throw New InvalidOperationException("No button " & answer)
    End Sub

    Private Sub Tick()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible OrElse f.IsDisposed Then Continue For
            If IsMessageBox(f) AndAlso m_Seen.Add(f) Then Messages.Add(MessageText(f))
            Dim handled As Boolean = False
            For Each rule In m_Rules.ToList()
                If rule(f) Then
                    handled = True
                    Exit For
                End If
            Next
            If Not handled AndAlso IsMessageBox(f) Then Click(f, "")
            If handled Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Runs body on a new UI thread and waits for it. An exception in body, or an unhandled one
    ''' on the UI thread, fails the test.
    ''' </summary>
    Public Sub Run(body As Action, Optional timeoutSeconds As Integer = 120)
        Dim failure As Exception = Nothing
        Dim ui As New Thread(Sub()
                                 AddHandler Application.ThreadException, Sub(s, e) Errors.Add(e.Exception)
                                 Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
                                 AddHandler timer.Tick, Sub()
                                                            Try
                                                                Tick()
                                                            Catch ex As Exception
                                                                Errors.Add(ex)
                                                            End Try
                                                        End Sub
                                 timer.Start()
                                 Try
                                     body()
                                 Catch ex As Exception
                                     failure = ex
                                 Finally
                                     timer.Stop()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                         f.Close()
                                     Next
                                 End Try
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        If Not ui.Join(TimeSpan.FromSeconds(timeoutSeconds)) Then
            Throw New TimeoutException("The UI did not finish; messages: " & String.Join(" | ", Messages))
        End If
        If failure IsNot Nothing Then Throw New Exception("UI thread failed", failure)
    End Sub
End Class
