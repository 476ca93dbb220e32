' Holds a load case name, its type as free text and a list of mode strings, all empty after
' construction.
Imports System.Collections.Generic

Public Class cLoadCase
    Public Name As String

    Public LoadCaseType As String

    Public Modes As List(Of String)

#Region "Constructors"
    Public Sub New()
        Name = String.Empty
        LoadCaseType = String.Empty
        Modes = New List(Of String)
    End Sub
#End Region

End Class
