''' <summary>
''' The program's start: the user picks the host program, then the dashboard opens.
''' </summary>
Module Program

    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        ' Without a handler, Mono closes a form whose Load throws, and the dialogs under it; with
        ' one, the form opens. fAbout and fProgressControl call Windows DLLs in Load.
        AddHandler Application.ThreadException, Sub(sender, e) xAppViewer.HandleException(e.Exception.Message, e.Exception)
        Using chooser As New fAppChooser
            If chooser.ShowDialog() <> DialogResult.OK Then Return
        End Using
        ' AppType is set by the chooser; the constructor reads it.
        Dim viewer As New xAppViewer
        viewer.ShowDashBoard()
    End Sub

End Module
