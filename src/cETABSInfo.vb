' Scans the Windows uninstall registry for installed copies of the target application and returns
' one cETABSVersionInfo per matching entry, with the newest major version first.
' FindAllInstalledVersions reads the uninstall key twice. The first pass uses an explicit 64-bit
' view of HKEY_LOCAL_MACHINE and the second uses Registry.LocalMachine, and both apply the same
' filter and field mapping to every subkey. cETABSVersionInfo only holds the values copied from
' one entry.
Imports Microsoft.Win32
Public Class cETABSInfo

    Public Function FindAllInstalledVersions() As List(Of cETABSVersionInfo)
        Dim root As String = "Software\Microsoft\Windows\CurrentVersion\Uninstall"
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey(root)
        ' Opening the base key with RegistryView.Registry64 reads the 64-bit uninstall list even
        ' from a 32-bit process, which registry redirection would otherwise send to the 32-bit
        ' list.
        Dim hklm64 As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
        Dim retList As List(Of cETABSVersionInfo) = New List(Of cETABSVersionInfo)
        Dim subkeys() As String = Nothing
        Dim uninstallKey As RegistryKey = hklm64.OpenSubKey(root)
        subkeys = uninstallKey.GetSubKeyNames()
        For i As Integer = 0 To subkeys.Length - 1
            Dim skey As RegistryKey = uninstallKey.OpenSubKey(subkeys(i))
            ' An entry lacking its install location or major version makes ToString fail on
            ' Nothing, and the empty Catch skips that whole entry.
            Try
                If Not skey.GetValue("DisplayName") Is Nothing Then
                    ' Contains is case-sensitive, so a DisplayName is listed only if it includes
                    ' this text exactly as written.
                    If skey.GetValue("DisplayName").ToString.Contains("ETABS") Then

                        Dim newInfo As cETABSVersionInfo = New cETABSVersionInfo
                        newInfo.DisplayName = skey.GetValue("DisplayName").ToString
                        ' The two-argument GetValue returns the given default when the value is
                        ' absent, so a missing version, date or minor field becomes an empty
                        ' string instead of failing.
                        newInfo.DisplayVersion = skey.GetValue("DisplayVersion", String.Empty).ToString
                        newInfo.InstallLocation = skey.GetValue("InstallLocation").ToString & "\ETABS.exe"
                        newInfo.InstallDate = skey.GetValue("InstallDate", String.Empty).ToString
                        ' TryParse writes 0 when the text is not a number, so such an entry is
                        ' kept but sorts after every real version.
                        Double.TryParse(skey.GetValue("VersionMajor").ToString, newInfo.VersionMajor)
                        newInfo.VersionMinor = skey.GetValue("VersionMinor", String.Empty).ToString

                        retList.Add(newInfo)
                    End If
                End If
            Catch
            Finally
                skey?.Close()
            End Try
        Next

        subkeys = key.GetSubKeyNames()
        For i As Integer = 0 To subkeys.Length - 1
            Dim skey As RegistryKey = key.OpenSubKey(subkeys(i))
            Try
                If Not skey.GetValue("DisplayName") Is Nothing Then
                    If skey.GetValue("DisplayName").ToString.Contains("ETABS") Then

                        Dim newInfo As cETABSVersionInfo = New cETABSVersionInfo
                        newInfo.DisplayName = skey.GetValue("DisplayName").ToString
                        newInfo.DisplayVersion = skey.GetValue("DisplayVersion", String.Empty).ToString
                        newInfo.InstallLocation = skey.GetValue("InstallLocation").ToString & "\ETABS.exe"
                        newInfo.InstallDate = skey.GetValue("InstallDate", String.Empty).ToString
                        Double.TryParse(skey.GetValue("VersionMajor").ToString, newInfo.VersionMajor)
                        newInfo.VersionMinor = skey.GetValue("VersionMinor", String.Empty).ToString

                        retList.Add(newInfo)
                    End If
                End If
            Catch
            Finally
                skey?.Close()
            End Try
        Next
        uninstallKey.Close()
        hklm64.Close()
        key.Close()
        If Not retList Is Nothing AndAlso retList.Count > 0 Then
            ' An ascending sort followed by Reverse gives descending order: majors 19, 21 and 20
            ' come back as 21, 20, 19.
            retList = retList.OrderBy(Function(x) x.VersionMajor).ToList
            retList.Reverse()
        End If
        Return retList
    End Function

End Class
Public Class cETABSVersionInfo

    Public Property DisplayName As String
    Public Property DisplayVersion As String
    Public Property VersionMajor As Double
    Public Property VersionMinor As String
    Public Property InstallDate As String
    Public Property InstallLocation As String

End Class
