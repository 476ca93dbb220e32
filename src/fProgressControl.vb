' A progress window that shows one ctrlProgess row per geometry task in miLayout and lets the user
' ask to cancel. Callers call Add when a task starts and Remove with a reason when it ends. Both
' call DoEvents so the window can repaint while the caller is busy. The Cancel flag is set by the
' button, and once it is set, Add creates no more rows. CloseMe closes the form through Invoke, so
' it can be called from another thread.
Imports System.Runtime.InteropServices
Public Class fProgressControl
    Inherits System.Windows.Forms.Form

    Private Declare Function RemoveMenu Lib "User32" (ByVal hMenu As IntPtr, _
    ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer

    Private Declare Function GetSystemMenu Lib "User32" (ByVal hWnd As IntPtr, _
    ByVal bRevert As Boolean) As IntPtr

    Private Declare Function GetMenuItemCount Lib "User32" (ByVal hWnd As IntPtr) As Integer
    ''' <summary>
    ''' Makes RemoveMenu read nPosition as a zero-based index instead of a command ID.
    ''' </summary>
    Private Const MF_BYPOSITION As Integer = &H400

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Property Cancel As Boolean
    ''' <summary>
    ''' Every row created by Add, in the order they were created.
    ''' </summary>
    Private tTasks As New List(Of ctrlProgess)

    Public Sub Add(inTask As eGeometry)
        If Not Cancel Then
            Dim tCtr As New ctrlProgess(inTask, GetLabel(inTask))
            tTasks.Add(tCtr)
            ' The control is built on the calling thread but added on miLayout's thread through
            ' Invoke, which blocks until the add is done.
            miLayout.Invoke(New Action(Sub() miLayout.Controls.Add(tCtr)))
        End If
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Event CancelProcess()

    Private Sub btnProgress_Click(sender As Object, e As EventArgs) Handles btnProgress.Click
        Me.Cancel = True
    End Sub

    Public Sub Remove(inTask As eGeometry, inReason As eMessageType)
        For i = 0 To miLayout.Controls.Count - 1
            ' The For upper bound is fixed when the loop starts, but DoEvents may change the
            ' collection, so the count is checked again on each pass.
            If i < miLayout.Controls.Count Then
                ' This assumes every child of miLayout is a ctrlProgess, and any other control
                ' type makes the cast fail.
                Dim tCtrl As ctrlProgess = CType(miLayout.Controls(i), ctrlProgess)
                ' Every row for the task is completed, not just the first one.
                If tCtrl.AssociatedTask = inTask Then
                    tCtrl.TaskCompleted(inReason)
                    System.Windows.Forms.Application.DoEvents()
                End If
            End If
        Next
    End Sub

    Public Sub CloseMe()
        Me.Invoke(New Action(Sub() Me.Close()))
    End Sub

    Private Function GetLabel(inTask As eGeometry) As String
        Select Case inTask
            Case eGeometry.GRIDS
                Return "Grids"
            Case eGeometry.AREAOBJECTS
                Return "Shells"
            Case eGeometry.FRAMES
                Return "Frames"
            Case eGeometry.Joints
                Return "Joints"
            Case eGeometry.RESULTS
                Return "Result"
            Case eGeometry.STORY
                Return "Stories"
            Case eGeometry.Solids
                Return "Solids"
            Case Else
                ' A value with no case here gets an empty label.
                Return ""
        End Select
    End Function

    Private Sub miLayout_ControlAdded(sender As Object, e As ControlEventArgs) Handles miLayout.ControlAdded
        ' Scrolls to the bottom so the newest row stays visible.
        miLayout.VerticalScroll.Value = miLayout.VerticalScroll.Maximum
    End Sub

    Private Sub fProgressControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim window As IntPtr = GetSystemMenu(Me.Handle, False)
        Dim count As Integer = GetMenuItemCount(window)
        ' Removes the last item of the window's system menu, found at position count - 1.
        RemoveMenu(window, count - 1, MF_BYPOSITION)
    End Sub

    Private Sub fProgressControl_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Me.Cancel Then
            Me.Cancel = True
        End If
    End Sub

End Class
