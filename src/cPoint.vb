''' <summary>
''' Holds a named point with coordinates, six Boolean restraint flags and a separate Restraint flag.
''' </summary>
Public Class cPoint

#Region "Public Properties"
    Public Name As String
    Public X As Double
    Public Y As Double
    Public Z As Double
    Public Restraint As Boolean
    Public U1 As Boolean
    Public U2 As Boolean
    Public U3 As Boolean
    Public R1 As Boolean
    Public R2 As Boolean
    Public R3 As Boolean
#End Region

#Region "Constructors"

    Public Sub New()
        Name = String.Empty
        X = 0
        Y = 0
        Z = 0
        Restraint = False
        U1 = False
        U2 = False
        U3 = False
        R1 = False
        R2 = False
        R3 = False
    End Sub

    Public Sub New(inName As String, inX As Double, inY As Double, inZ As Double)
        Name = inName
        X = inX
        Y = inY
        Z = inZ
        Restraint = False
    End Sub

    ''' <summary>
    ''' inRest must hold at least six values, mapped by index 0 to 5 onto U1, U2, U3, R1, R2 and R3;
    ''' a shorter array throws IndexOutOfRangeException. Restraint is not derived from these flags
    ''' and stays False.
    ''' </summary>
    Public Sub New(inName As String, inX As Double, inY As Double, inZ As Double, inRest As Boolean())
        Name = inName
        X = inX
        Y = inY
        Z = inZ
        U1 = inRest(0)
        U2 = inRest(1)
        U3 = inRest(2)
        R1 = inRest(3)
        R2 = inRest(4)
        R3 = inRest(5)
    End Sub
#End Region

End Class
