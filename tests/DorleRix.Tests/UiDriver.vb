Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the program's code on the tests' one UI thread under Xvfb and plays the user: every 100 ms
''' it looks at the open forms and applies the first rule that fits. Message boxes without a rule
''' are answered with their first button. Every message box text is kept in Messages.
''' </summary>
Friend Class UiDriver
    Private ReadOnly m_Rules As New List(Of Func(Of Form, Boolean))
    Private ReadOnly m_Seen As New HashSet(Of Form)
    Private ReadOnly m_Shown As New HashSet(Of Form)
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Errors As New List(Of Exception)

    ''' <summary>
    ''' Once a shown form of type T is visible, and ready says so where given, act runs on it once;
    ''' whenIdle keeps it out of the program's Application.DoEvents calls, so that the program's handler
    ''' that pumps them has finished before act closes the form.
    ''' </summary>
    Public Sub OnForm(Of T As Form)(act As Action(Of T), Optional ready As Func(Of T, Boolean) = Nothing, Optional whenIdle As Boolean = False)
        Dim done As Boolean = False
        m_Rules.Add(Function(f)
                        If done OrElse Not TypeOf f Is T Then Return False
                        If whenIdle AndAlso InDoEvents() Then Return False
                        If ready IsNot Nothing AndAlso Not ready(DirectCast(f, T)) Then Return False
                        done = True
                        ' Posted, so that a dialog act opens does not hold up the next ticks.
                        f.BeginInvoke(New Action(Sub()
                                                     If whenIdle AndAlso InDoEvents() Then
                                                         done = False
                                                         Return
                                                     End If
                                                     Try
                                                         act(DirectCast(f, T))
                                                     Catch ex As Exception
                                                         Errors.Add(ex)
                                                     End Try
                                                 End Sub))
                        Return True
                    End Function)
    End Sub

    Private Shared Function InDoEvents() As Boolean
        Return New Diagnostics.StackTrace().GetFrames().Any(Function(frame) frame.GetMethod().Name = "DoEvents")
    End Function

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
        If Environment.GetEnvironmentVariable("DRIVER_DEBUG") IsNot Nothing Then Console.WriteLine("tick " & Threading.Thread.CurrentThread.ManagedThreadId & ": " & String.Join(",", Application.OpenForms.Cast(Of Form).Select(Function(x) x.GetType().Name & ":" & x.Visible)))
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            m_Shown.Add(f)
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
    ''' All tests share one UI thread: Mono's WinForms posts every BackgroundWorker and async
    ''' completion to the first thread that made a control.
    ''' </summary>
    Private Shared ReadOnly s_Work As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private Shared ReadOnly s_UiThread As Thread = StartUiThread()

    Private Shared Function StartUiThread() As Thread
        Dim ui As New Thread(Sub()
                                 For Each work In s_Work.GetConsumingEnumerable()
                                     work()
                                 Next
                             End Sub)
        ui.IsBackground = True
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Return ui
    End Function

    ''' <summary>
    ''' Runs body on the UI thread and waits for it. An exception in body fails the test; so does a
    ''' UI that does not finish, whose forms are then closed.
    ''' </summary>
    Public Sub Run(body As Action, Optional timeoutSeconds As Integer = 60)
        Dim failure As Exception = Nothing
        Dim finished As New ManualResetEventSlim(False)
        s_Work.Add(Sub()
                       Dim handler As New ThreadExceptionEventHandler(Sub(s, e) Errors.Add(e.Exception))
                       AddHandler Application.ThreadException, handler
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
                           timer.Dispose()
                           RemoveHandler Application.ThreadException, handler
                           For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                               f.Close()
                           Next
                           ' Takes the quit message that an Application.Exit in body may have left.
                           Application.DoEvents()
                           ' Forms left to the finalizer break Mono's shutdown, so they go now.
                           For Each f In m_Shown
                               f.Dispose()
                           Next
                           GC.Collect()
                           GC.WaitForPendingFinalizers()
                           finished.Set()
                       End Try
                   End Sub)
        If Not finished.Wait(TimeSpan.FromSeconds(timeoutSeconds)) Then
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                f.BeginInvoke(New Action(AddressOf f.Close))
            Next
            finished.Wait(TimeSpan.FromSeconds(10))
            Throw New TimeoutException("The UI did not finish; messages: " & String.Join(" | ", Messages) & "; errors: " & String.Join(" | ", Errors))
        End If
        If failure IsNot Nothing Then Throw failure
    End Sub
End Class
