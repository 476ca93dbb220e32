''' <summary>
''' A request to process a model, as fModelChooser.ProcessModel takes it.
''' </summary>
Public Class cCommand
    Public Property ModelURL As String
End Class
