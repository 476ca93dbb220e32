''' <summary>
''' A load case offered in fUploadOptions. The list shows these objects and collects the checked
''' ones by ToString, so ToString gives the case name.
''' </summary>
Public Class cLoadCaseDetail
    Public Property Name As String
    Public Property RunStatus As Boolean
    Public Property LoadCombo As Boolean

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
