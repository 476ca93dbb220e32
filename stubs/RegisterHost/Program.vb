' Stand-in for what the ETABS and SAP2000 installers leave in the registry: the uninstall entry
' (HKLM\Software\Microsoft\Windows\CurrentVersion\Uninstall\<key>) that cETABSInfo and cSAPInfo read
' to find the installed hosts. Mono keeps this registry under /etc/mono/registry.
'
'   RegisterHost ETABS|SAP2000 <major>[.<minor>] [installDir]    registers that version
'   RegisterHost --remove ETABS|SAP2000 <major>                   removes it again
Imports Microsoft.Win32

Module Program
    Private Const UninstallRoot As String = "Software\Microsoft\Windows\CurrentVersion\Uninstall"

    Function Main(ByVal args() As String) As Integer
        Dim remove As Boolean = args.Length > 0 AndAlso args(0) = "--remove"
        Dim rest() As String = If(remove, args.Skip(1).ToArray, args)
        Dim major As Integer = 0
        Dim minor As Integer = 0
        If rest.Length < 2 OrElse rest.Length > 3 OrElse Not {"ETABS", "SAP2000"}.Contains(rest(0).ToUpperInvariant) _
            OrElse Not ParseVersion(rest(1), major, minor) OrElse (remove AndAlso rest.Length = 3) Then
            Console.Error.WriteLine("Usage: RegisterHost ETABS|SAP2000 <major>[.<minor>] [installDir]")
            Console.Error.WriteLine("       RegisterHost --remove ETABS|SAP2000 <major>")
            Return 1
        End If

        Dim product As String = rest(0).ToUpperInvariant
        Dim keyName As String = String.Format("CSI {0} {1}", product, major)
        ' A 64-bit installer writes the 64-bit view; the uninstall root itself is kept on removal,
        ' as on Windows, where it always exists.
        Using uninstall As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64).CreateSubKey(UninstallRoot)
            If remove Then
                uninstall.DeleteSubKeyTree(keyName, False)
                Console.WriteLine("Removed {0} {1}.", product, major)
                Return 0
            End If

            Dim installDir As String = If(rest.Length = 3, rest(2), String.Format("C:\Program Files\Computers and Structures\{0} {1}", product, major))
            Using entry As RegistryKey = uninstall.CreateSubKey(keyName)
                entry.SetValue("DisplayName", String.Format("{0} {1}", product, major))
                entry.SetValue("DisplayVersion", String.Format("{0}.{1}.0", major, minor))
                entry.SetValue("VersionMajor", major, RegistryValueKind.DWord)
                entry.SetValue("VersionMinor", minor, RegistryValueKind.DWord)
                entry.SetValue("InstallDate", Date.Today.ToString("yyyyMMdd"))
                entry.SetValue("InstallLocation", installDir)
            End Using
            Console.WriteLine("Registered {0} {1}.{2} at {3}.", product, major, minor, installDir)
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' Reads "21" or "21.1"; False for anything else.
    ''' </summary>
    Private Function ParseVersion(ByVal inText As String, ByRef outMajor As Integer, ByRef outMinor As Integer) As Boolean
        Dim parts() As String = inText.Split("."c)
        outMinor = 0
        If parts.Length > 2 OrElse Not Integer.TryParse(parts(0), outMajor) OrElse outMajor <= 0 Then Return False
        Return parts.Length = 1 OrElse Integer.TryParse(parts(1), outMinor)
    End Function
End Module
