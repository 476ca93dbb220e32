''' <summary>
''' One joint's displacement for one load case and step, as written to JointDisplacement.txt and
''' the mode shape files.
''' </summary>
Public Class cJointDisplacement
    Public Obj As String
    Public Elm As String
    Public LoadCase As String
    Public LoadType As String
    Public StepType As String
    Public StepNum As Double
    Public U1 As Double
    Public U2 As Double
    Public U3 As Double
    Public R1 As Double
    Public R2 As Double
    Public R3 As Double
    Public Period As Double
End Class

''' <summary>
''' One frame force value at one station, as written to the frame force files.
''' </summary>
Public Class cFrameResult
    Public FrameName As String
    Public Value As Double
    Public Station As Double
    Public StepNum As Double
    Public StepType As String
End Class

''' <summary>
''' One mode of a modal case, as the host's ModalPeriod call reports it. The seven value form takes
''' the period, frequency, circular frequency and eigenvalue; the eight value form takes the period
''' and the UX, UY, SumUX and SumUY mass ratios.
''' </summary>
Public Class cModeShape
    Public LoadCase As String
    Public StepType As String
    Public StepNum As Double
    Public Period As Double
    Public Frequency As Double
    Public CircFreq As Double
    Public EigenValue As Double
    Public UX As Double
    Public UY As Double
    Public SumUX As Double
    Public SumUY As Double

    Public Sub New(inLoadCase As String, inStepType As String, inStepNum As Double, inPeriod As Double, inFrequency As Double, inCircFreq As Double, inEigenValue As Double)
        LoadCase = inLoadCase
        StepType = inStepType
        StepNum = inStepNum
        Period = inPeriod
        Frequency = inFrequency
        CircFreq = inCircFreq
        EigenValue = inEigenValue
    End Sub

    Public Sub New(inLoadCase As String, inStepType As String, inStepNum As Double, inPeriod As Double, inUX As Double, inUY As Double, inSumUX As Double, inSumUY As Double)
        LoadCase = inLoadCase
        StepType = inStepType
        StepNum = inStepNum
        Period = inPeriod
        UX = inUX
        UY = inUY
        SumUX = inSumUX
        SumUY = inSumUY
    End Sub
End Class

''' <summary>
''' Results of one extraction run. The handlers create it; nothing reads it yet.
''' </summary>
Public Class cResultsMain
End Class
