Imports System
Imports System.Collections.Generic
Imports System.Linq

''' <summary>
''' One distributed load on frame FN. It spans Dis1 to Dis2, with values Val1 at the start and Val2
''' at the end.
''' </summary>
Public Class cDistributedLoad
    ''' <summary>
    ''' Gets or sets the frame object name to which the distributed load is applied.
    ''' </summary>
    ''' <value>
    ''' A <see cref="String"/> value  frame object name.
    ''' </value>
    Public FN As String


    Public LP As String


    ''' <summary>
    ''' Gets or sets the load type.
    ''' [1-Force, 2-Moment, 3-Strain, 4-Defections]
    ''' </summary>
    Public RT As Integer


    ''' <summary>
    ''' Gets or sets the load direction that must be applied on the point.
    ''' - For local direction the value range from 1 to 6.
    ''' - For global directions the value for:
    ''' [1-Global X , 2-Global Y , 3-Global Z , 4-Projected X , 5-Projected Y , 6-Projected Z , 7-Gravity]
    ''' </summary>
    Public Dir As Double


    ''' <summary>
    ''' Defines if the start distance <see cref="Dis1"/> value is related to the existing frame object or a new scale.
    ''' </summary>
    Public RD1 As Double


    ''' <summary>
    ''' Defines if the end distance <see cref="Dis2"/> value is related to the existing frame object or a new scale.
    ''' </summary>
    Public RD2 As Double


    ''' <summary>
    ''' Start distance along the frame, read together with RD1.
    ''' </summary>
    Public Dis1 As Double


    ''' <summary>
    ''' End distance along the frame, read together with RD2.
    ''' </summary>
    Public Dis2 As Double


    ''' <summary>
    ''' Gets or sets the staring value of the distributed load.
    ''' </summary>
    Public Val1 As Double


    ''' <summary>
    ''' Gets or sets the ending vlaue of the distributed load.
    ''' </summary>
    Public Val2 As Double



    ''' <summary>
    ''' Creates a new instance of the <see cref="cDistributedLoad"/>  class.
    ''' </summary>
    Public Sub New()
        ' Zero for RT and Dir lies outside their documented ranges, so both must be set before the
        ' load is used.
        FN = String.Empty
        LP = String.Empty
        RT = 0
        Dir = 0
        RD1 = 0
        RD2 = 0
        Dis1 = 0
        Dis2 = 0
        Val1 = 0
        Val2 = 0
    End Sub


    ''' <summary>
    ''' Creates a new instance of the <see cref="cDistributedLoad"/>  class.
    ''' </summary>
    Public Sub New(inFN As String, inLP As String, inRT As Integer, inDir As Double, inRD1 As Double, inRD2 As Double,
                   inDis1 As Double, inDis2 As Double, inVal1 As Double, inVal2 As Double)
        ' Values are stored as given. RT, Dir, the distances and the values are not range-checked.
        FN = inFN
        LP = inLP
        RT = inRT
        Dir = inDir
        RD1 = inRD1
        RD2 = inRD2
        Dis1 = inDis1
        Dis2 = inDis2
        Val1 = inVal1
        Val2 = inVal2
    End Sub

End Class


''' <summary>
''' Holds the four load lists. There is no constructor, so the lists stay Nothing until
''' InitializeEntities runs.
''' </summary>
Public Class cLoads
    Public FrameDistributedLoads As List(Of cDistributedLoad)
    Public FramePointLoads As List(Of cPointLoad)
    Public FrameTemperatureLoads As List(Of cTemperatureLoad)
    Public PointDispLoads As List(Of cPointDisplacementLoad)


    ''' <summary>
    ''' Replaces all four lists with new empty ones and drops any loads already held.
    ''' </summary>
    Public Sub InitializeEntities()
        Me.FrameDistributedLoads = New List(Of cDistributedLoad)
        Me.FramePointLoads = New List(Of cPointLoad)
        Me.FrameTemperatureLoads = New List(Of cTemperatureLoad)
        Me.PointDispLoads = New List(Of cPointDisplacementLoad)
    End Sub
End Class

''' <summary>
''' A concentrated load on frame FN at distance Dst.
''' </summary>
Public Class cPointLoad
    ''' <summary>
    ''' Gets or sets the frame object name to which the point load is applied.
    ''' </summary>
    ''' <value>
    ''' A <see cref="String"/> value  frame object name.
    ''' </value>
    Public FN As String


    Public LP As String


    ''' <summary>
    ''' Gets or sets the load type.
    ''' [1-Force, 2-Moment, 3-Strain, 4-Defections]
    ''' </summary>
    Public RT As Integer


    ''' <summary>
    ''' Gets or sets the load direction that must be applied on the point.
    ''' For local direction the value range from 1 to 6.
    ''' For global directions the value for:
    ''' [1-Global X , 2-Global Y , 3-Global Z , 4-Projected X , 5-Projected Y , 6-Projected Z , 7-Gravity]
    ''' </summary>
    Public Dir As Double


    ''' <summary>
    ''' Defines if the distance value is related to the existing frame object or a new scale.
    ''' </summary>
    Public RDst As Double


    ''' <summary>
    ''' Distance of the load along the frame, read together with RDst.
    ''' </summary>
    Public Dst As Double


    ''' <summary>
    ''' Gets or sets the load value.
    ''' </summary>
    Public Val As Double


    ''' <summary>
    ''' Creates a new instance of the <see cref="cPointLoad"/>  class.
    ''' </summary>
    Public Sub New()
        ' Zero for RT and Dir lies outside their documented ranges, so both must be set before the
        ' load is used.
        FN = String.Empty
        LP = String.Empty
        RT = 0
        Dir = 0
        RDst = 0
        Dst = 0
        Val = 0
    End Sub


    ''' <summary>
    ''' Creates a new instance of the <see cref="cPointLoad"/>  class.
    ''' </summary>
    Public Sub New(inFN As String, inLP As String, inRT As Integer, inDir As Double, inRDst As Double, inDst As Double,
                   inVal As Double)
        FN = inFN
        LP = inLP
        RT = inRT
        Dir = inDir
        RDst = inRDst
        Dst = inDst
        Val = inVal
    End Sub

End Class

''' <summary>
''' A temperature load on frame FN with value Val.
''' </summary>
Public Class cTemperatureLoad
    ''' <summary>
    ''' Gets or sets the frame object name to which the temperature load is applied.
    ''' </summary>
    Public FN As String


    Public LP As String


    Public RT As Integer


    Public PN As String


    ''' <summary>
    ''' Gets or sets the load value.
    ''' </summary>
    Public Val As Double


    ''' <summary>
    ''' Creates a new instance of the <see cref="cTemperatureLoad"/>  class.
    ''' </summary>
    Public Sub New()
        ' Strings start empty and numbers start at zero.
        FN = String.Empty
        LP = String.Empty
        RT = 0
        Val = 0
        PN = String.Empty
    End Sub


    ''' <summary>
    ''' Creates a new instance of the <see cref="cTemperatureLoad"/>  class.
    ''' </summary>
    Public Sub New(inFN As String, inLP As String, inRT As Integer, inVal As Double, inPN As String)
        FN = inFN
        LP = inLP
        RT = inRT
        Val = inVal
        PN = inPN
    End Sub

End Class
