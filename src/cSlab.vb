Public Class cSlab
    ''' <summary>
    ''' Slab - Name
    ''' </summary>
    Public N As String


    ''' <summary>
    ''' Slab Property Name
    ''' </summary>
    Public PN As String


    ''' <summary>
    ''' Local axes orientation
    ''' </summary>
    Public O As String


    ''' <summary>
    ''' Slab points in the order they were added. The list is empty, not Nothing, after
    ''' construction.
    ''' </summary>
    Public PT As List(Of cPoint)


    Public Sub New()
        N = String.Empty
        PN = String.Empty
        O = String.Empty
        PT = New List(Of cPoint)
    End Sub
End Class
