''' <summary>
''' Search dialog of fModelChooser. Its toolbar button is hidden, so nothing opens it.
''' </summary>
Public Class fSearch
    Inherits Form
End Class
