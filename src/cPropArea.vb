''' <summary>
''' Holds an area property record; the constructor clears every field except A, which keeps its
''' default of zero.
''' </summary>
Public Class cPropArea
    Public N As String
    Public T As Double
    Public B As Double
    Public Typ As String
    Public A As Double


    Public Sub New()
        N = String.Empty
        T = 0
        B = 0
        Typ = String.Empty
    End Sub
End Class
