''' <summary>
''' One grid line of a grid system: its ID, ordinate O, visibility V and bubble position BL. All are
''' public fields with no validation.
''' </summary>
Public Class cGridLine


#Region "Public Properties"
    ''' <summary>
    ''' Gets or sets the Grid ID  [X].
    ''' </summary>
    ''' <value>
    ''' The String Grid ID.
    ''' </value>
    Public GridId As String


    ''' <summary>
    ''' Gets or sets the location ordinate  [N].
    ''' </summary>
    ''' <value>
    ''' The numeric (double) Ordinate.
    ''' </value>
    Public O As Double


    ''' <summary>
    ''' Gets or sets the visibility  [N].
    ''' </summary>
    ''' <value>
    ''' The boolean value Visibility.
    ''' </value>
    Public V As Boolean


    ''' <summary>
    ''' Gets or sets the position of the bubble at on the grid line [#]
    ''' </summary>
    ''' <value>
    ''' The String value position. 
    ''' </value>
    Public BL As String


#End Region


#Region "Constructors"
    ''' <summary>
    ''' Creates a new instance of the <see cref="cGridLine"/> class.
    ''' </summary>
    Public Sub New()
        ' Defaults are an empty ID and bubble text, ordinate zero, and a visible line.
        GridId = String.Empty
        O = 0
        V = True
        BL = String.Empty
    End Sub


    ''' <summary>
    ''' Creates a new instance of the <see cref="cGridLine"/> class.
    ''' </summary>
    Public Sub New(inGridId As String, inO As Double, inV As Boolean, inBL As String)
        GridId = inGridId
        O = inO
        V = inV
        BL = inBL
    End Sub


#End Region

End Class
