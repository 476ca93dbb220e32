''' <summary>
''' Holds one frame member record: names, two cPoint references, offset arrays, an integer and an
''' angle. O1, O2 and CP stay Nothing and zero until SetInsertionPoints is called.
''' </summary>
Public Class cFrameObject
    Public N As String
    Public PJ As cPoint
    Public PK As cPoint
    Public XS As String
    Public O1 As Double()
    Public O2 As Double()
    Public CP As Integer
    Public SN As String
    Public A As Double

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies references, not contents, so the copy shares PJ, PK, O1 and O2 with inFrame, and
    ''' edits made through either object show in both.
    ''' </summary>
    Public Sub New(inFrame As cFrameObject)
        N = inFrame.N
        PJ = inFrame.PJ
        PK = inFrame.PK
        XS = inFrame.XS
        O1 = inFrame.O1
        O2 = inFrame.O2
        CP = inFrame.CP
        SN = inFrame.SN
        A = inFrame.A
    End Sub

    Public Sub New(inFrameName As String, inFrameSectionName As String, inPoint1 As cPoint, inPoint2 As cPoint, inAngle As Double)
        N = inFrameName
        XS = inFrameSectionName

        ' Each coordinate is rewritten on the caller's own cPoint before it is stored, so inPoint1
        ' and inPoint2 change in place.
        inPoint1.X = cCommon.FormatValue(inPoint1.X, 5)
        inPoint1.Y = cCommon.FormatValue(inPoint1.Y, 5)
        inPoint1.Z = cCommon.FormatValue(inPoint1.Z, 5)
        PJ = inPoint1

        inPoint2.X = cCommon.FormatValue(inPoint2.X, 5)
        inPoint2.Y = cCommon.FormatValue(inPoint2.Y, 5)
        inPoint2.Z = cCommon.FormatValue(inPoint2.Z, 5)
        PK = inPoint2

        A = cCommon.FormatValue(inAngle, 5)
    End Sub

    Public Sub SetInsertionPoints(inOffset1 As Double(), inOffset2 As Double(), inCardinalPoint As Integer)
        O1 = inOffset1
        O2 = inOffset2
        CP = inCardinalPoint
    End Sub
End Class
