''' <summary>
''' What fUploadOptions collects and the handlers read. Both lists start empty, never Nothing,
''' because PopulateData and the handlers read them at once.
''' </summary>
Public Class cUploadOptions
    Public Property ModelName As String = String.Empty
    Public Property ModelDescription As String = String.Empty
    Public Property Grids As Boolean
    Public Property AreaObjects As Boolean
    Public Property ModeShapes As Boolean
    Public Property JointDisplacement As Boolean
    Public Property JointReaction As Boolean
    Public Property FrameForces As Boolean
    Public Property FrameLoadDistributed As Boolean
    Public Property FrameLoadPoint As Boolean
    Public Property FrameLoadTemp As Boolean
    Public Property PointLoadDips As Boolean
    Public Property PointLoadForces As Boolean
    Public Property SelectedLoadCases As List(Of String) = New List(Of String)
    Public Property AvailableLoadCases As List(Of cLoadCaseDetail) = New List(Of cLoadCaseDetail)
End Class
