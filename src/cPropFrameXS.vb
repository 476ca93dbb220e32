''' <summary>
''' Holds a frame section record of numeric fields, a section type and a material name; the
''' constructor zeroes the numbers and sets ST to eSectionTypes.NotAvailable.
''' </summary>
Public Class cPropFrameXS
    Public N As String
    Public H As Double
    Public BF As Double
    Public TW As Double
    Public TF As Double
    Public TwF As Double
    Public TwT As Double
    Public TwC As Double
    Public ST As eSectionTypes
    Public Mat As String

    Public Sub New()
        N = String.Empty
        H = 0
        BF = 0
        TW = 0
        TF = 0
        TwT = 0
        TwF = 0
        TwC = 0
        ST = eSectionTypes.NotAvailable
        Mat = String.Empty
    End Sub
End Class
