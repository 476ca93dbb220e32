''' <summary>
''' A tool strip label. fModelChooser declares two of these and never creates them.
''' </summary>
Public Class ctrlTsLabel
    Inherits ToolStripLabel
End Class
