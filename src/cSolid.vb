Public Class cSolid
    ''' <summary>
    ''' Solid Object - Name
    ''' </summary>
    Public N As String


    ''' <summary>
    ''' Points of the solid. The constructor starts this list empty.
    ''' </summary>
    Public PT As List(Of cPoint)


    Public Sub New()
        N = String.Empty
        PT = New List(Of cPoint)
    End Sub
End Class
