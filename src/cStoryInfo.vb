''' <summary>
''' Holds one story's name, elevation, height, master flag, the name of a similar story and splice
''' settings. Both constructors only store values: elevation and height are not derived from each
''' other, and SimilarToStory is a plain name that is not checked against any story list.
''' </summary>
Public Class cStoryInfo

#Region "Public Properties"
    Public StoryName As String

    Public StoryElevation As Double

    Public StoryHeight As Double

    Public IsMasterStory As Boolean

    Public SimilarToStory As String

    Public SpliceAbove As Boolean

    Public SpliceHeight As Double
#End Region


#Region "Constructors"
    ''' <summary>
    ''' The defaults describe a story that is not a master, is similar to no story and has no
    ''' splice.
    ''' </summary>
    Public Sub New()
        StoryName = String.Empty
        StoryElevation = 0
        StoryHeight = 0
        IsMasterStory = False
        SimilarToStory = String.Empty
        SpliceAbove = False
        SpliceHeight = 0
    End Sub


    ''' <summary>
    ''' Arguments map one-to-one onto the fields in declaration order.
    ''' </summary>
    Public Sub New(inStoryName As String, inStoryElevation As Double, inStoryHeight As Double, inIsMasterStory As Boolean, inSimilarToStory As String, inSpliceAbove As Boolean, inSpliceHeight As Double)
        StoryName = inStoryName
        StoryElevation = inStoryElevation
        StoryHeight = inStoryHeight
        IsMasterStory = inIsMasterStory
        SimilarToStory = inSimilarToStory
        SpliceAbove = inSpliceAbove
        SpliceHeight = inSpliceHeight
    End Sub

#End Region

End Class
