''' <summary>
''' The program's start: the user picks the host program, then the dashboard opens.
''' </summary>
Module Program

    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        Using chooser As New fAppChooser
            If chooser.ShowDialog() <> DialogResult.OK Then Return
        End Using
        ' AppType is set by the chooser; the constructor reads it.
        Dim viewer As New xAppViewer
        viewer.ShowDashBoard()
    End Sub

End Module
