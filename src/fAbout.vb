''' <summary>
''' Fills an About dialog with the application version and live system details. On load, the form
''' reads the file version of the running assembly, sets its title and name label, centers itself
''' and then calls GetAbout. GetAbout queries physical memory and the Windows version through the
''' sAbout native calls, maps the platform and version numbers to a Windows name, and writes the
''' results into labels. Link handlers open a web page or a folder under the user's documents.
''' </summary>
Public Class fAbout

    Private Sub GetAbout()
        Dim procArc, EvalStr As String

        Dim MemStus As sAbout.MEMORYSTATUSEX = New sAbout.MEMORYSTATUSEX()
        Dim VerInfo As sAbout.OSVERSIONINFO
        VerInfo = New sAbout.OSVERSIONINFO()

        ' Determine processor architecture:
        If xAppViewer.Is64BitOS Then
            procArc = "64-bit"
        Else
            procArc = "32-bit"
        End If

        lblCopyR.Text = String.Format("Copyright {0} 1984-2017 Brightline Engineering Labs", Convert.ToChar(169))

        ' Get memory information:
        Call sAbout.GlobalMemoryStatusEx(MemStus)
        ' Bytes are integer-divided by 1024 to give KB, so 8,589,934,592 bytes becomes 8388608,
        ' shown as 8,388,608 KB.
        lblTot.Text = Format(CLng(MemStus.ullTotalPhys) \ 1024, "###,###,###") & " KB"
        lblAvail.Text = Format(CLng(MemStus.ullAvailPhys) \ 1024, "###,###,###") & " KB"

        ' Determine Windows version:
        VerInfo.dwOSVersionInfoSize = 148
        ' The size field must be set before this call so that GetVersionEx can tell which
        ' structure layout it was given.
        Call sAbout.GetVersionEx(VerInfo)

        ' Determine the version and name:
        EvalStr = ""
        ' Platform 1 is the Windows 9x family and platform 2 the NT family; any other platform
        ' leaves the name empty.
        If VerInfo.dwPlatformId = 1 Then
            ' Minor version 0 is checked without looking at the major version, so any platform 1
            ' system with minor 0 shows as Windows95.
            If VerInfo.dwMinorVersion = 0 Then
                EvalStr = "Windows95"
            ElseIf VerInfo.dwMinorVersion = 10 And VerInfo.dwMajorVersion = 4 Then
                EvalStr = "Windows98"
            ElseIf VerInfo.dwMinorVersion = 90 And VerInfo.dwMajorVersion = 4 Then
                EvalStr = "Windows Millenium"
            End If
        ElseIf VerInfo.dwPlatformId = 2 Then
            ' Major version 5 with a minor version of 2 or higher matches no inner case and leaves
            ' the name empty.
            Select Case VerInfo.dwMajorVersion
                Case Is <= 4
                    EvalStr = "Windows NT"
                Case 5
                    Select Case VerInfo.dwMinorVersion
                        Case 0
                            EvalStr = "Windows 2000"
                        Case 1
                            EvalStr = "Windows XP"
                    End Select
                ' Other major versions above 6 match no case and show only the numbers.
                Case 10
                    EvalStr = "Windows 10"
                Case 6 ' For Windows VISTA, 7, 8, and 10
                    Select Case VerInfo.dwMinorVersion
                        Case 0
                            EvalStr = "Windows Vista"
                        Case 1
                            EvalStr = "Windows 7"
                        Case 2
                            EvalStr = "Windows 8"
                        Case 3
                            EvalStr = "Windows 8.1"
                        Case 4
                            EvalStr = "Windows 10"
                    End Select
            End Select
        End If
        ' Only the low 16 bits of the build number are kept, so a result could read "Windows 7
        ' (Version 6.1)  Build 7601  64-bit".
        lblWin.Text = EvalStr & Space(1) & _
                      "(Version " & VerInfo.dwMajorVersion & "." & _
                      VerInfo.dwMinorVersion & ")" & _
                      "  Build " & (VerInfo.dwBuildNumber And &HFFFF&) & _
                      Space(2) & procArc
        ' Get the service pack version:
        EvalStr = ""
        lblSP.Text = EvalStr

        EvalStr = ""
        lblDays.Text = EvalStr

    End Sub

    Private Sub fAbout_Load(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) Handles MyBase.Load
        Dim FileVer As FileVersionInfo, Ver As String

        FileVer = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        With FileVer
            ' Index 0 is the separator, so file parts 6, 1 and 42 give "6.1.42"; the private part
            ' is not shown.
            Ver = String.Format("{1}{0}{2}{0}{3}", ".", .FileMajorPart.ToString, .FileMinorPart.ToString, .FileBuildPart.ToString)
        End With

        Me.Text = "About " & xAppViewer.ApplicationName
        Me.Label3.Text = xAppViewer.ApplicationName & " v" & Ver
        CenterToScreen()
        Call GetAbout()

    End Sub

    'Shows the given webpage when the link is clicked. 
    Private Sub lblWebLink_LinkClicked(ByVal sender As System.Object, _
                                       ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
                                       Handles lblWebLink.LinkClicked
        ' The label's own text is used as the address, so changing the displayed text changes
        ' where the link goes.
        cCommon.OpenInBrowser(lblWebLink.Text)
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, _
                                       ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        System.Diagnostics.Process.Start("www.vendor-site.example/sales")
    End Sub

    Private Sub lblUserSettings_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        ' Explorer opens a named subfolder of the user's Documents folder, which is what
        ' SpecialFolder.Personal returns.
        System.Diagnostics.Process.Start("explorer.exe", System.Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\ZenleLixCloud")
    End Sub
End Class
