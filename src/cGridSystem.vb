''' <summary>
''' Holds a named grid system with a global origin, rotation fields, a bubble size, three lists of
''' cGridLine and a cGeneralGrid. The parameterless constructor creates every list and the general
''' grid. The other constructor stores the given X and Y lists by reference and leaves ZGrd and
''' GeneralGrid as Nothing.
''' </summary>
Public Class cGridSystem

    Public Name As String
    Public X As Double
    Public Y As Double
    Public Z As Double
    Public Rx As Double
    Public Ry As Double
    Public Rz As Double
    Public Bs As Double
    Public XGrd As List(Of cGridLine)
    Public YGrd As List(Of cGridLine)
    Public ZGrd As List(Of cGridLine)

    Public GeneralGrid As cGeneralGrid
    Public GridType As eGridSystemType
#Region "Constructors"
    Public Sub New()
        Name = String.Empty
        X = 0
        Y = 0
        Rz = 0
        Bs = 0
        XGrd = New List(Of cGridLine)
        YGrd = New List(Of cGridLine)
        ZGrd = New List(Of cGridLine)
        GeneralGrid = New cGeneralGrid
    End Sub


    Public Sub New(inName As String, inGlobalX As Double, inGlobalY As Double, inRotation As Double, inBubbleSize As Double,
                   inXGrd As List(Of cGridLine), inYGrd As List(Of cGridLine))
        Name = inName
        X = inGlobalX
        Y = inGlobalY
        Rz = inRotation
        Bs = inBubbleSize
        XGrd = inXGrd
        YGrd = inYGrd

    End Sub


#End Region
End Class
