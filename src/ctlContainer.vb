' Hosts a grid of ctlButton tiles in miLayout and keeps a single tile highlighted across all such
' panels. Add gives each tile the next counter value and routes its Click to ButtonClick.
' ButtonClick clears the other tiles, creates a missing model, raises ObjectSelected and reports
' through the shared xAppViewer.EventsPublisher. Clear and Remove also update
' xAppViewer.UploadedModels. Option Compare Text makes String comparisons in this file
' case-insensitive.
Option Compare Text
Public Class ctlContainer

    Private mObject As cCloudModelInfo
    Private mCounter As Integer
    Private mShowCaption As Boolean

    Public Event ObjectSelected(sender As Object,
                                inObject As cCloudModelInfo)

    Sub New()
        ' Every panel subscribes here, and that subscription is how a click in one panel clears
        ' the highlights in the others.
        AddHandler xAppViewer.EventsPublisher.ReportModelSelected, AddressOf EventsPublisher_ReportModelSelected
        InitializeComponent()
        Me.Dock = DockStyle.Fill
        mShowCaption = True
    End Sub

    ''' <summary>
    ''' Also empties the shared UploadedModels list. mCounter is not reset, so new buttons keep
    ''' counting on. The removed buttons are disposed.
    ''' </summary>
    Sub Clear()
        xAppViewer.UploadedModels.Clear()
        ' The controls are copied out first because Controls.Clear only detaches them and leaves
        ' their disposal to this code.
        Dim removed = miLayout.Controls.Cast(Of Control).ToList()
        miLayout.Controls.Clear()
        removed.ForEach(Sub(c) c.Dispose())
    End Sub

    Sub Add(inObject As cCloudModelInfo, inIcon As String)
        Dim newBtn As New ctlButton(inObject, inIcon, mCounter, mShowCaption)
        AddHandler newBtn.Click, AddressOf ButtonClick
        miLayout.Controls.Add(newBtn)
        mCounter += 1
    End Sub

    Sub Add(inType As Type, inIcon As String)
        ' The tile starts with no model, and ButtonClick creates one from the type on the first
        ' click.
        Dim newBtn As New ctlButton(inType, Nothing, inIcon, mCounter, mShowCaption)
        AddHandler newBtn.Click, AddressOf ButtonClick
        miLayout.Controls.Add(newBtn)
        mCounter += 1
    End Sub

    ''' <summary>
    ''' Matches by ModelID and removes only the first match, and every button must have a ModelInfo. Exit
    ''' For is needed because removing shifts the collection under the fixed loop bound.
    ''' </summary>
    Sub Remove(inModelInfo As cCloudModelInfo)
        For i As Integer = 0 To miLayout.Controls.Count - 1
            Dim btn As ctlButton = TryCast(miLayout.Controls(i),
                                           ctlButton)
            If btn IsNot Nothing Then
                If btn.ModelInfo.ModelID = inModelInfo.ModelID Then
                    miLayout.Controls.Remove(miLayout.Controls(i))
                    btn.Dispose()
                    ' The button is matched by ModelID, but the object removed from UploadedModels
                    ' is the argument itself.
                    xAppViewer.UploadedModels.Remove(inModelInfo)
                    Exit For
                End If
            End If

        Next
    End Sub

    ReadOnly Property Count() As Integer
        Get
            Return miLayout.Controls.Count
        End Get
    End Property

    Default ReadOnly Property [Object](inIndex As Integer) As cCloudModelInfo
        Get
            ' Controls are indexed in layout order. A type-based tile that has not been clicked
            ' yet gives Nothing.
            Return DirectCast(miLayout.Controls(inIndex), ctlButton).ModelInfo
        End Get
    End Property

    ReadOnly Property Buttons(inIndex As Integer) As ctlButton
        Get
            Return DirectCast(miLayout.Controls(inIndex), ctlButton)
        End Get
    End Property

    Sub ButtonClick(Sender As Object, e As EventArgs)

        ' Iterating As ctlButton casts every child, so miLayout must hold only tiles.
        For Each ctl As ctlButton In miLayout.Controls
            If ctl.Selected Then
                ctl.Selected = False
            End If
        Next

        Dim button As ctlButton = DirectCast(Sender, ctlButton)
        button.Selected = True

        If button.ModelInfo Is Nothing Then

            ' If no model can be created, mObject keeps the previous selection, and ObjectSelected
            ' reports that older model.
            If button.InitializeModelInfo Then
                mObject = button.ModelInfo
            End If
        Else
            mObject = button.ModelInfo
        End If
        RaiseEvent ObjectSelected(Me, mObject)
        ' Other panels receive this and clear their selections, while this panel skips itself in
        ' EventsPublisher_ReportModelSelected.
        xAppViewer.EventsPublisher.ReportModelSelectionStatus(Me)
    End Sub

    ''' <summary>
    ''' Returns the model from the latest click in this panel, and neither Clear nor Remove resets
    ''' it.
    ''' </summary>
    Function SelectedObject() As cCloudModelInfo
        Return mObject
    End Function

    Property ShowCaption() As Boolean
        Get
            Return mShowCaption
        End Get
        Set(Value As Boolean)
            ' The value is stored for later Add calls and also pushed to each existing tile.
            mShowCaption = Value
            For Each ctl As ctlButton In miLayout.Controls
                ctl.ShowCaption = Value
            Next

        End Set
    End Property

    Function GetSize() As Integer
        Dim columnCount As Integer
        ' Columns are 118 pixels wide and rows 126 high. A 500-pixel layout gives 4 columns, so 9
        ' tiles make 3 rows and a height of 378 + 12 = 390. Five tiles in one row give 126 + 20 =
        ' 146, and no tiles give 12. The layout must be at least 118 pixels wide, because zero
        ' columns make the division non-finite and CInt then throws.
        columnCount = CInt(Math.Floor(miLayout.Width / 118))
        Dim rowCount As Integer = CInt(Math.Ceiling(miLayout.Controls.Count / columnCount))
        Dim height As Double = 126 * rowCount
        If rowCount = 1 Then
            height += 20
        Else
            height += 12
        End If
        Return CInt(height)

    End Function

    Private Sub EventsPublisher_ReportModelSelected(sender As Object)
        ' Only the highlights are cleared; mObject is left as it was and no event is raised.
        If Not Me Is sender Then
            For Each ctl As ctlButton In miLayout.Controls
                If ctl.Selected Then
                    ctl.Selected = False
                End If
            Next
        End If
    End Sub

End Class
