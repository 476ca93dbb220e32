' Plain data classes that hold a structural model and its launch settings, with public fields and
' no behaviour beyond constructors. cSAPModal gathers lists of joints, frames, slabs, solids,
' stories, grids, sections, area properties and materials.
Option Explicit On

Imports System.Web.Script.Serialization


Public Class cPointDisplacementLoad
    Public PN As String
    Public LP As String
    Public LCStep As Integer
    Public U1 As Double
    Public U2 As Double
    Public U3 As Double
    Public R1 As Double
    Public R2 As Double
    Public R3 As Double
    ''' <summary>
    ''' Sets both strings to empty and every number to zero, so a new load never holds Nothing in PN
    ''' or LP.
    ''' </summary>
    Public Sub New()
        PN = ""
        LP = ""
        LCStep = 0
        U1 = 0
        U2 = 0
        U3 = 0
        R1 = 0
        R2 = 0
        R3 = 0
    End Sub

    ''' <summary>
    ''' Copies each argument into its field with no checks, and the arguments are matched by
    ''' position.
    ''' </summary>
    Public Sub New(inPN As String, inLP As String, inLCStep As Integer, inU1 As Double, inU2 As Double, inU3 As Double, inR1 As Double, inR2 As Double, inR3 As Double)
        PN = inPN
        LP = inLP
        LCStep = inLCStep
        U1 = inU1
        U2 = inU2
        U3 = inU3
        R1 = inR1
        R2 = inR2
        R3 = inR3
    End Sub

End Class

Public Class cMaterial
    Public N As String
    Public Type As String
    Public E As Double
    Public U As Double
    Public A As Double
    Public G As Double
    Public W As Double
    Public M As Double

    ''' <summary>
    ''' Leaves strings as Nothing and numbers at zero.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies every field from inMat into a separate object; inMat must not be Nothing or the first
    ''' read throws.
    ''' </summary>
    Public Sub New(inMat As cMaterial)
        N = inMat.N
        E = inMat.E
        U = inMat.U
        A = inMat.A
        G = inMat.G
        Type = inMat.Type
        W = inMat.W
        M = inMat.M
    End Sub

    Public Sub New(ByVal inName As String, ByVal inType As String, ByVal inE As Double, ByVal inU As Double, ByVal inA As Double, ByVal inG As Double, ByVal inW As Double, ByVal inM As Double)
        N = inName
        Type = inType
        E = inE
        U = inU
        A = inA
        G = inG
        W = inW
        M = inM
    End Sub
End Class

Public Class cSAPModal

    ''' <summary>
    ''' Version starts as "2" for each new model, while Unit stays Nothing until set.
    ''' </summary>
    Public Version As String = "2"
    Public Unit As String

    ''' <summary>
    ''' Each list is created with the object, so callers can add items at once without a null check.
    ''' </summary>
    Public Joints As New List(Of cPoint)
    Public Frames As New List(Of cFrameObject)
    Public FramesDisp As New List(Of cFrameObject)
    Public Slabs As New List(Of cSlab)
    Public Solids As New List(Of cSolid)

    Public Stories As New List(Of cStoryInfo)
    Public GridSystems As New List(Of cGridSystem)

    Public FrameSections As New List(Of cPropFrameXS)
    Public PropAreas As New List(Of cPropArea)

    Public Materials As New List(Of cMaterial)
End Class

''' <summary>
''' Fields start as Nothing, False and zero until the caller fills them.
''' </summary>
Public Class cLaunchParam

    Public ModelId As String
    Public UserId As String
    Public ModeldPath As String
    Public ApplicationPath As String
    Public MainWindowName As String
    Public GetAnalysisResults As Boolean
    Public RequestedApp As eApp
End Class
