''' <summary>
''' Groups model counts and a description; with no constructor, Description starts as Nothing.
''' </summary>
Public Class cModelInfo
    Public NoOfStories As Integer
    Public NoOfPoints As Integer
    Public NoOfFrames As Integer
    Public NoOfAreaObjects As Integer
    Public Description As String
End Class
