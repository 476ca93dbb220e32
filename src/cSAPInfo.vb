Imports Microsoft.Win32
Public Class cSAPInfo

    ''' <summary>
    ''' Reads SAP2000 uninstall entries from the 64-bit view and then the process's default view,
    ''' as cETABSInfo does for ETABS. Entries seen in both views are not deduplicated. The result is
    ''' sorted by VersionMajor, highest first.
    ''' </summary>
    Public Function FindInstalledVersionsOfSAP() As List(Of cSAPVersionInfo)
        Dim root As String = "Software\Microsoft\Windows\CurrentVersion\Uninstall"
        Dim retList As List(Of cSAPVersionInfo) = New List(Of cSAPVersionInfo)

        Dim hklm64 As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
        ReadEntries(hklm64.OpenSubKey(root), retList)
        hklm64.Close()

        ' In a 32-bit process this view is redirected to the 32-bit uninstall keys.
        ReadEntries(Registry.LocalMachine.OpenSubKey(root), retList)

        ' An empty list is returned as-is, never Nothing.
        If retList.Count > 0 Then
            ' OrderBy is stable and Reverse makes it descending, as in cETABSInfo.
            retList = retList.OrderBy(Function(x) x.VersionMajor).ToList
            retList.Reverse()
        End If
        Return retList
    End Function

    ''' <summary>
    ''' Adds every entry under inUninstallKey whose DisplayName contains "SAP2000". An entry lacking
    ''' its install location or major version is skipped.
    ''' </summary>
    Private Sub ReadEntries(ByVal inUninstallKey As RegistryKey, ByVal outList As List(Of cSAPVersionInfo))
        If inUninstallKey Is Nothing Then Exit Sub
        Dim subkeys() As String = inUninstallKey.GetSubKeyNames()
        For i As Integer = 0 To subkeys.Length - 1
            Dim skey As RegistryKey = inUninstallKey.OpenSubKey(subkeys(i))
            Try
                If Not skey.GetValue("DisplayName") Is Nothing Then
                    If skey.GetValue("DisplayName").ToString.Contains("SAP2000") Then

                        Dim newInfo As cSAPVersionInfo = New cSAPVersionInfo
                        newInfo.DisplayName = skey.GetValue("DisplayName").ToString
                        newInfo.DisplayVersion = skey.GetValue("DisplayVersion", String.Empty).ToString
                        ' Appends the executable file name to the install folder, for example
                        ' "C:\Apps\Host" becomes "C:\Apps\Host\SAP2000.exe".
                        newInfo.InstallLocation = skey.GetValue("InstallLocation").ToString & "\SAP2000.exe"
                        newInfo.InstallDate = skey.GetValue("InstallDate", String.Empty).ToString
                        ' A non-numeric VersionMajor leaves 0, which sorts that entry last.
                        Double.TryParse(skey.GetValue("VersionMajor").ToString, newInfo.VersionMajor)

                        outList.Add(newInfo)
                    End If
                End If
            Catch
            Finally
                skey?.Close()
            End Try
        Next
        inUninstallKey.Close()
    End Sub

End Class
