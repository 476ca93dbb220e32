''' <summary>
''' General grid lines stored as parallel lists. Entry i of every list describes the same line, so
''' add to all lists together and keep their lengths equal.
''' </summary>
Public Class cGeneralGrid
    Public GridLineIDGen As List(Of String)


    ''' <summary>
    ''' Gets or sets the X ordinate of the first end grid line of this general grid line. [L]
    ''' </summary>
    ''' <value>
    ''' The numeric (double) value of the X ordinate.
    ''' </value>
    Public GenOrdX1 As List(Of Double)


    ''' <summary>
    ''' Gets or sets the Y ordinate of the first end of this general grid line. [L]
    ''' </summary>
    ''' <value>
    ''' The numeric (double) value of the Y ordinate.
    ''' </value>
    Public GenOrdY1 As List(Of Double)


    ''' <summary>
    ''' Gets or sets the X ordinate of the second end of this general grid line. [L]
    ''' </summary>
    ''' <value>
    ''' The numeric (double) value of the X ordinate.
    ''' </value>
    Public GenOrdX2 As List(Of Double)


    ''' <summary>
    ''' Gets or sets the Y ordinate of the second end of this general grid line. [L]
    ''' </summary>
    ''' <value>
    ''' The numeric (double) value of the Y ordinate.
    ''' </value>
    Public GenOrdY2 As List(Of Double)


    Public VisibleGen As List(Of Boolean)


    Public BubbleLocGen As List(Of String)


#Region "Constructors"
    ''' <summary>
    ''' Creates a new instance of the <see cref="cGeneralGrid"/> class.
    ''' </summary>
    Public Sub New()
        GridLineIDGen = New List(Of String)
        GenOrdX1 = New List(Of Double)
        GenOrdY1 = New List(Of Double)
        GenOrdX2 = New List(Of Double)
        GenOrdY2 = New List(Of Double)
        VisibleGen = New List(Of Boolean)
        BubbleLocGen = New List(Of String)
    End Sub


    ''' <summary>
    ''' Creates a new instance of the <see cref="cGeneralGrid"/> class.
    ''' </summary>
    Public Sub New(inGridLineIDGen As List(Of String), inGenOrdX1 As List(Of Double),
                   inGenOrdX2 As List(Of Double), inGenOrdY1 As List(Of Double), inGenOrdY2 As List(Of Double), inBubbleLocGen As List(Of String))
        ' Parameters arrive as X1, X2, Y1, Y2, which is not the field order. The lists are kept by
        ' reference, not copied, so later changes made by the caller show here.
        GridLineIDGen = inGridLineIDGen
        GenOrdX1 = inGenOrdX1
        GenOrdY1 = inGenOrdY1
        GenOrdX2 = inGenOrdX2
        GenOrdY2 = inGenOrdY2
        BubbleLocGen = inBubbleLocGen
    End Sub

#End Region

End Class
