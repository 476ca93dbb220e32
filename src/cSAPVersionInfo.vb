' Plain data holder: name, version text, numeric major version, install date and location, all
' settable.
Imports Microsoft.Win32

Public Class cSAPVersionInfo
    Public Property DisplayName As String
    Public Property DisplayVersion As String
    Public Property VersionMajor As Double
    Public Property InstallDate As String
    Public Property InstallLocation As String

    Public Sub New()

    End Sub

End Class
