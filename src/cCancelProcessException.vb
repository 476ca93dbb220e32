Imports System.Exception
''' <summary>
''' A separate type so that cancellation can be caught apart from other errors.
''' </summary>
Public Class cCancelProcessException
    Inherits Exception
    ' Creates a new exception with default properties
    Public Sub New()
    End Sub
    ' Creates a new exception with a custom message
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
