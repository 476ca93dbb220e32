Imports System.Diagnostics
Imports System.IO.Compression
Imports System.Reflection
Imports System.Text
Imports System.Web.Script.Serialization

''' <summary>
''' Uploading a model from the model chooser, through the handler that the newest installed
''' host selects, and the refusals on the way.
''' </summary>
<Collection("Program")>
Public Class UploadTests
    Implements IDisposable

    ''' <summary>
    ''' Sample model files: a preview image whose length sits at byte 48, then the model's JSON (see
    ''' ReadSample and Preview).
    ''' </summary>
    Private Shared ReadOnly Samples As String = Path.Combine(StandIns.Root, "stubs", "CSiAPI", "samples")
    ''' <summary>
    ''' The demo account's folder; each uploaded model lives in &lt;host&gt;\&lt;model name&gt;
    ''' under it, and Listing walks it.
    ''' </summary>
    Private Shared ReadOnly Account As String = Path.Combine(StandIns.DropboxRoot, "demo-token")
    ''' <summary>
    ''' Where the program writes a model before uploading it; cleared in the constructor so
    ''' ExtractionIsRefused can check that it never appears.
    ''' </summary>
    Private Shared ReadOnly Temp As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "ZenleLixCloud")
    Private ReadOnly m_Driver As New UiDriver
    ''' <summary>The ErrorBox's outcome line and messages, one a line, when one was shown.</summary>
    Private m_ErrorBox As String

    ''' <summary>
    ''' Runs before each test, since xUnit makes a new instance per test, so each test has its own
    ''' driver and rules. The fLogsViewer rule records the error box and closes it, so m_ErrorBox
    ''' stays Nothing when none is shown.
    ''' </summary>
    Public Sub New(standIns As StandIns)
        StandIns.Reset()
        Hosts.RemoveAll()
        If Directory.Exists(Temp) Then Directory.Delete(Temp, True)
        m_Driver.OnForm(Of fLogsViewer)(Sub(f)
                                             ' The group box text is the outcome line and cell 1
                                             ' of each row is a message, joined by vbLf, so
                                             ' StartsWith checks the outcome line and Contains can
                                             ' match any message.
                                             m_ErrorBox = f.GroupBox1.Text & vbLf & String.Join(vbLf, f.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(1).Value))
                                             f.Close()
                                         End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Hosts.RemoveAll()
    End Sub

    ''' <summary>
    ''' Each handler with the host, version, sample and load case that reach it.
    ''' </summary>
    Public Shared ReadOnly EachHandler As Object()() = {
        New Object() {"ETABS", 21, "Tower.edb", "Dead"}, New Object() {"ETABS", 16, "Tower.edb", "Dead"},
        New Object() {"SAP2000", 22, "Frame.sdb", "DEAD"}, New Object() {"SAP2000", 19, "Frame.sdb", "DEAD"}}

    ''' <summary>
    ''' Registers the host and makes its folder in the account hold a model, so the chooser lists one.
    ''' </summary>
    Private Shared Sub InstallHost(host As String, version As Integer)
        Hosts.Register(host, version)
        ' Any host other than "ETABS" is treated as SAP2000.
        xAppViewer.AppType = If(host = "ETABS", eApp.ETABS, eApp.SAP2000)
        ' Gives the host's folder one model, so the chooser's wait for UploadedModels.Count > 0
        ' ends.
        Directory.CreateDirectory(Path.Combine(Account, host, "Bridge"))
    End Sub

    ''' <summary>
    ''' One upload per handler: the version installed picks ETABSHandler (21), ETABSHandlerV16 (16),
    ''' SAPHandler (22) or SAPHandlerV19 (19). The file is picked in the file dialog.
    ''' </summary>
    <Theory>
    <MemberData(NameOf(EachHandler))>
    Public Sub UploadsThroughTheNewestHostsHandler(host As String, version As Integer, sample As String, loadCase As String)
        InstallHost(host, version)
        ' The name carries the version, e.g. Tower.edb at 21 gives "Tower21", so each theory row
        ' writes its own local and cloud folders.
        Dim name = Path.GetFileNameWithoutExtension(sample) & version
        Dim local = Path.Combine(Temp, name)
        Dim cloud = Path.Combine(Account, host, name)
        ' The rule matches any Form, and ready narrows it to Mono's file dialog by type name,
        ' because DialogForm is not a public type.
        m_Driver.OnForm(Of Form)(Sub(d) PickFile(d, Path.Combine(Samples, sample)), ready:=Function(d) d.GetType().Name = "DialogForm")
        m_Driver.OnForm(Of fUploadOptions)(Sub(f)
                                               f.txtModelName.Text = name
                                               ' FindStringExact gives the load case's index in the
                                               ' list, so only that case is checked.
                                               f.lstbLoadCases.SetItemChecked(f.lstbLoadCases.FindStringExact(loadCase), True)
                                               ' Every output box is ticked, so the geometry and
                                               ' result files checked below are all written.
                                               For Each box In {f.ckbGrid, f.ckAreaObjects, f.ckbJoinDis, f.ckbFrameForces, f.ckbModeShapes}
                                                   box.Checked = True
                                               Next
                                               f.btnOK.PerformClick()
                                           End Sub)
        Dim listed As Boolean = False
        InModelChooser(Sub(c)
                           c.tsbUploadModel.PerformClick()
                           ' Waits up to 10 seconds until every local file is in the cloud and the
                           ' chooser lists the model; listed keeps the answer for after the UI has
                           ' closed.
                           listed = WaitFor(Function() Uploaded(local, cloud) AndAlso xAppViewer.UploadedModels.Exists(Function(m) m.ModelName = name))
                       End Sub)

        Assert.Null(m_ErrorBox)
        Assert.True(listed)
        Dim model = ReadSample(sample)
        Dim geometry = Json(Unpack(Path.Combine(local, "Structural", name & ".txt")))
        ' Sorting both sides makes the frame-name comparison ignore order; the sample uses Name
        ' and the written geometry uses N.
        Assert.Equal(Values(model("Frames"), "Name").OrderBy(Function(n) n), Values(geometry("Frames"), "N").OrderBy(Function(n) n))
        ' A sample without Stories must give an empty StoryName list.
        Assert.Equal(If(model.ContainsKey("Stories"), Values(model("Stories"), "Name"), {}), Values(geometry("Stories"), "StoryName"))
        ' Every grid system keeps its Z lines.
        Assert.Equal(DirectCast(model("GridSystems"), ArrayList).Cast(Of Dictionary(Of String, Object)).Select(Function(g) If(g.ContainsKey("ZLines"), g("ZLines").Count, 0)),
                     DirectCast(geometry("GridSystems"), ArrayList).Cast(Of Dictionary(Of String, Object)).Select(Function(g) g("ZGrd").Count))
        ' Results holds exactly one folder, the single case ticked.
        Assert.Equal({loadCase}, Directory.GetDirectories(Path.Combine(local, "Results")).Select(Function(d) Path.GetFileName(d)))
        ' The sample's last frame has no forces for the case, so the file is closed after the frame before it.
        Dim forces = DirectCast(model("Results")("FrameForce"), ArrayList).Cast(Of Dictionary(Of String, Object)).Where(Function(r) r("Case") = loadCase)
        ' The file holds a bare JSON array; wrapping it as {"r": ...} lets Json, which reads a
        ' dictionary, parse it.
        Dim axial = Json("{""r"":" & Unpack(Path.Combine(local, "Results", loadCase, "AxialForces.gz")) & "}")("r")
        ' Pairs are compared in order as Frame:F(0) against FrameName:Value, so the order of
        ' frames and the axial value must both match.
        Assert.Equal(forces.Select(Function(r) r("Frame") & ":" & CDbl(r("F")(0))), DirectCast(axial, ArrayList).Cast(Of Dictionary(Of String, Object)).Select(Function(r) r("FrameName") & ":" & CDbl(r("Value"))))
        Dim expected = DirectCast(model("Results")("JointDispl"), ArrayList).Cast(Of Dictionary(Of String, Object)).Where(Function(r) r("Case") = loadCase)
        Dim written = Json("{""r"":" & Unpack(Path.Combine(local, "Results", loadCase, "JointDisplacement.txt")) & "}")("r")
        ' U3 in the written file must equal the third component, U(2), of each sample displacement
        ' for the case.
        Assert.Equal(expected.Select(Function(r) CDbl(r("U")(2))), Values(written, "U3").Select(Function(v) CDbl(v)))
        ' Comparing decoded pixels rather than bytes lets a differently encoded preview match, as
        ' long as the image is the same.
        Assert.Equal(Pixels(Preview(sample)), Pixels(Convert.FromBase64String(File.ReadAllText(Path.Combine(local, "Structural", name & ".b64")))))
    End Sub

    ''' <summary>
    ''' Cancel in the progress window while the results are read ends the run, in every handler:
    ''' no warning, nothing uploaded.
    ''' </summary>
    <Theory>
    <MemberData(NameOf(EachHandler))>
    Public Sub CancelWhileResultsAreReadStopsTheRun(host As String, version As Integer, sample As String, loadCase As String)
        InstallHost(host, version)
        ' The model path is set beforehand, and no rule answers a file dialog in this test.
        xAppViewer.ModelNameAndPath = Path.Combine(Samples, sample)
        m_Driver.OnForm(Of fUploadOptions)(Sub(f)
                                               f.txtModelName.Text = "Cancelled"
                                               f.lstbLoadCases.SetItemChecked(f.lstbLoadCases.FindStringExact(loadCase), True)
                                               f.ckbFrameForces.Checked = True
                                               f.ckbJoinDis.Checked = True
                                               f.btnOK.PerformClick()
                                           End Sub)
        ' Equal listings before and after show that nothing reached the account.
        Dim before = Listing()
        InModelChooser(Sub(c)
                           AddHandler xAppViewer.EventsPublisher.ReportProgress, Sub(m)
                                                                                     ' Pressing the progress window's button on the
                                                                                     ' "Extracting results for" message cancels while
                                                                                     ' results are read, not while options are open.
                                                                                     If m.StartsWith("Extracting results for") Then xAppViewer.ProgressBar.btnProgress.PerformClick()
                                                                                 End Sub
                           c.tsbUploadModel.PerformClick()
                       End Sub)

        ' Unlike a cancel in the options (see the next test), this cancel shows no error box.
        Assert.Null(m_ErrorBox)
        Assert.Equal(before, Listing())
    End Sub

    <Fact>
    Public Sub OptionsRefuseAnEmptyOrKeptNameAndCancelStopsTheRun()
        Hosts.Register("ETABS", 21)
        xAppViewer.ModelNameAndPath = Path.Combine(Samples, "Tower.edb")
        Dim emptyError As String = Nothing, stayed As Boolean = False
        ' "No" refuses the overwrite, so the options form must stay open with the name kept.
        m_Driver.Answer("already exists", "No")
        m_Driver.OnForm(Of fUploadOptions)(Sub(f)
                                               f.txtModelName.Text = ""
                                               f.btnOK.PerformClick()
                                               ' Read straight after the click, while the form
                                               ' still shows the validation error.
                                               emptyError = f.ErrorProvider1.GetError(f.txtModelName)
                                               f.txtModelName.Text = "tower"
                                               f.btnOK.PerformClick()
                                               ' Per the asserts, "tower" in lower case clashes
                                               ' with the account's existing model.
                                               stayed = f.Visible AndAlso f.DialogResult = DialogResult.None
                                               f.btnCancel.PerformClick()
                                           End Sub)
        Dim before = Listing()
        InModelChooser(Sub(c) c.tsbUploadModel.PerformClick())

        Assert.Equal("Name cannot be empty.", emptyError)
        Assert.True(stayed)
        ' Single holds only because the empty name is flagged through ErrorProvider, not by a
        ' message box.
        Assert.Contains("already exists", Assert.Single(m_Driver.Messages))
        ' Cancel in the options ends with an error box whose outcome is the user stop.
        Assert.Contains("User terminated the process.", m_ErrorBox)
        Assert.Equal(before, Listing())
    End Sub

    <Fact>
    Public Sub OverwritingAnExistingModelReplacesIt()
        Hosts.Register("ETABS", 21)
        xAppViewer.ModelNameAndPath = Path.Combine(Samples, "Tower.edb")
        ' "Yes" accepts the overwrite, so the upload continues under the existing name.
        m_Driver.Answer("already exists", "Yes")
        Dim cloud = Path.Combine(Account, "ETABS", "Tower")
        ' The options close only once the old model is gone.
        Dim goneWhenClosed As Boolean = False
        m_Driver.OnForm(Of fUploadOptions)(Sub(f)
                                               ' Checks, when the options close, whether the old
                                               ' cloud folder is already gone.
                                               AddHandler f.FormClosed, Sub() goneWhenClosed = Not Directory.Exists(cloud)
                                               f.btnOK.PerformClick()
                                           End Sub)
        Dim done As Boolean = False
        InModelChooser(Sub(c)
                           c.tsbUploadModel.PerformClick()
                           done = WaitFor(Function() Uploaded(Path.Combine(Temp, "Tower"), cloud))
                       End Sub)

        Assert.True(goneWhenClosed)
        Assert.True(done)
        Assert.Equal(Pixels(Preview("Tower.edb")), Pixels(Convert.FromBase64String(File.ReadAllText(Path.Combine(cloud, "Structural", "Tower.b64")))))
        ' The account ends up with Bridge and one Tower, not two entries named Tower.
        Assert.Equal({"Bridge", "Tower"}, xAppViewer.UploadedModels.Select(Function(m) m.ModelName).OrderBy(Function(n) n))
    End Sub

    ''' <summary>
    ''' A read-only model folder, with an empty read-only folder in it, is uploaded like any other.
    ''' </summary>
    <Fact>
    Public Sub AReadOnlyModelFolderIsUploaded()
        Dim local = Path.Combine(StandIns.Work, "Kept")
        Directory.CreateDirectory(Path.Combine(local, "Structural"))
        Directory.CreateDirectory(Path.Combine(local, "Empty"))
        File.WriteAllText(Path.Combine(local, "Structural", "Kept.b64"), "preview")
        For Each folder In {local, Path.Combine(local, "Structural"), Path.Combine(local, "Empty")}
            ' Each folder is marked read-only, including the empty one and the one that holds the
            ' file.
            File.SetAttributes(folder, FileAttributes.Directory Or FileAttributes.ReadOnly)
        Next
        Dim done As Boolean = False
        Try
            InModelChooser(Sub(c)
                               ' Calls Upload directly with the prepared folder, with no
                               ' extraction before it.
                               c.Upload({local}, xAppViewer.CloudStorageDirectory)
                               ' Uploaded compares files only, so the empty folder is not part of
                               ' this check.
                               done = WaitFor(Function() Uploaded(local, Path.Combine(Account, "ETABS", "Kept")))
                           End Sub)
        Finally
            ' Runs in Finally, so the read-only marks are cleared even when the upload or wait
            ' throws.
            For Each folder In {local, Path.Combine(local, "Structural"), Path.Combine(local, "Empty")}
                File.SetAttributes(folder, FileAttributes.Directory)
            Next
        End Try

        Assert.True(done)
    End Sub

    <Fact>
    Public Sub AModelTheHostCannotOpenIsACriticalError()
        Hosts.Register("ETABS", 21)
        xAppViewer.ModelNameAndPath = Path.Combine(StandIns.Work, "Broken.edb")
        ' Plain text instead of a sample's layout, so the host cannot open it.
        File.WriteAllText(xAppViewer.ModelNameAndPath, "ETABS model, not JSON")
        Dim before = Listing()
        InModelChooser(Sub(c) c.tsbUploadModel.PerformClick())

        ' The outcome line comes first in m_ErrorBox, and the host's message follows on its own
        ' line.
        Assert.StartsWith("Could not extract data.", m_ErrorBox)
        Assert.Contains("Could not open the model.", m_ErrorBox)
        Assert.Equal(before, Listing())
    End Sub

    <Fact>
    Public Sub AnAlmostFullDropboxGetsNothing()
        Hosts.Register("ETABS", 21)
        xAppViewer.ModelNameAndPath = Path.Combine(Samples, "Tower.edb")
        ' With this value the test expects the refusal to name an almost full Dropbox.
        Environment.SetEnvironmentVariable("DROPBOX_STANDIN_ALLOCATION", "2000")
        m_Driver.OnForm(Of fUploadOptions)(Sub(f)
                                               f.txtModelName.Text = "Tower2"
                                               f.btnOK.PerformClick()
                                           End Sub)
        Dim before = Listing()
        InModelChooser(Sub(c) c.tsbUploadModel.PerformClick())

        Assert.Null(m_ErrorBox)
        Assert.StartsWith("Model cannot be uploaded. Your Dropbox is almost full.", Assert.Single(m_Driver.Messages))
        ' The model is still written locally, so the refusal comes after extraction and before
        ' anything is uploaded.
        Assert.True(Directory.Exists(Path.Combine(Temp, "Tower2", "Structural")))
        Assert.Equal(before, Listing())
    End Sub

    ''' <summary>
    ''' The refusals before a handler opens the model: a message each, and no extraction.
    ''' </summary>
    <Theory>
    <InlineData("ETABS", 0, "Tower.edb", "Could not find the supported versions of ETABS")>
    <InlineData("SAP2000", 0, "Frame.sdb", "Could not find the supported versions of SAP2000")>
    <InlineData("ETABS", 15, "Tower.edb", "Could not connect to ETABS")>
    <InlineData("ETABS", 21, "Gone.edb", "Model does not exist.")>
    <InlineData("ETABS", 21, "(Untitled).edb", "Model is not saved.")>
    Public Sub ExtractionIsRefused(host As String, version As Integer, model As String, message As String)
        ' Rows with version 0 register no host at all.
        If version > 0 Then Hosts.Register(host, version)
        xAppViewer.AppType = If(host = "ETABS", eApp.ETABS, eApp.SAP2000)
        xAppViewer.ModelNameAndPath = Path.Combine(Samples, model)
        Dim extracted As Boolean = True
        ' ExtractData runs on the driver's UI thread with a 30-second limit, without the sign-in
        ' and chooser flow.
        m_Driver.Run(Sub()
                         Dim viewer As New xAppViewer
                         extracted = xAppViewer.ExtractData()
                     End Sub, 30)

        Assert.False(extracted)
        Assert.StartsWith(message, Assert.Single(m_Driver.Messages))
        ' Temp was deleted in the constructor, so its absence shows that nothing was extracted.
        Assert.False(Directory.Exists(Temp))
    End Sub

#Region "Helpers"

    ''' <summary>
    ''' Signs in as the demo user and runs body on the model chooser once it lists the account's
    ''' models; the chooser closes after.
    ''' </summary>
    Private Sub InModelChooser(body As Action(Of fModelChooser))
        ' The sign-in rule runs once, when the sign-in page appears, with the demo account's name
        ' and password.
        m_Driver.OnForm(Of fSignInPage)(Sub(f)
                                             f.txtUserName.Text = "demo"
                                             f.txtPassword.Text = "demo123"
                                             f.btnSignIn.PerformClick()
                                         End Sub)
        ' whenIdle keeps the body out of the program's DoEvents loops, so the handler that opened
        ' the chooser has returned before the body runs and closes it.
        m_Driver.OnForm(Of fModelChooser)(Sub(f)
                                               Try
                                                   ' Waits until the chooser has listed the account's
                                                   ' models before body acts on it.
                                                   WaitFor(Function() xAppViewer.UploadedModels.Count > 0)
                                                   body(f)
                                                   ' Dropbox answers still on their way would reach a closed chooser.
                                                   WaitFor(Function() False, 0.5)
                                               Finally
                                                   ' Closing in Finally lets Run finish even when body
                                                   ' throws, instead of waiting for its timeout.
                                                   f.Close()
                                               End Try
                                           End Sub, whenIdle:=True)
        ' Call is needed to invoke a method on a New expression; the whole flow must finish within
        ' 30 seconds.
        m_Driver.Run(Sub() Call New xAppViewer().ShowDashBoard(), 30)
    End Sub

    ''' <summary>
    ''' Types fileName into Mono's file dialog (a DialogForm, not a public type) and opens it.
    ''' </summary>
    Private Shared Sub PickFile(dialog As Form, fileName As String)
        ' The dialog form's private owner field holds the FileDialog, and its private fields hold
        ' the name box and the open button.
        Dim owner = dialog.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog)
        Dim field = Function(n As String) GetType(FileDialog).GetField(n, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner)
        DirectCast(field("fileNameComboBox"), ComboBox).Text = fileName
        DirectCast(field("openSaveButton"), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' Keeps the UI running until done answers True or seconds pass; gives done's last answer.
    ''' </summary>
    Private Shared Function WaitFor(done As Func(Of Boolean), Optional seconds As Double = 10) As Boolean
        Dim till = Date.Now.AddSeconds(seconds)
        ' DoEvents every 20 ms keeps timers, rules and posted completions running while this code
        ' blocks the UI thread.
        Do Until done() OrElse Date.Now > till
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        ' done is asked once more, so the answer reflects the state at return; WaitFor(Function()
        ' False, 0.5) just pumps for half a second.
        Return done()
    End Function

    ''' <summary>
    ''' True when the folder written for the upload is in the cloud folder, file for file.
    ''' </summary>
    Private Shared Function Uploaded(local As String, cloud As String) As Boolean
        If Not Directory.Exists(local) OrElse Not Directory.Exists(cloud) Then Return False
        ' Each file under local must exist under cloud with the same bytes; extra cloud files are
        ' ignored, and a local folder with no files counts as uploaded.
        Return Directory.GetFiles(local, "*", SearchOption.AllDirectories).All(
            Function(f)
                ' Substring keeps the relative part, e.g. local "/t/Tower" and file
                ' "/t/Tower/Structural/Tower.b64" give cloud & "/Structural/Tower.b64".
                Dim there = cloud & f.Substring(local.Length)
                Return File.Exists(there) AndAlso File.ReadAllBytes(there).SequenceEqual(File.ReadAllBytes(f))
            End Function)
    End Function

    ''' <summary>
    ''' Every folder and file in the demo account's Dropbox.
    ''' </summary>
    Private Shared Function Listing() As String()
        ' Sorted so that two listings compare equal whatever order the file system returns them
        ' in.
        Return Directory.GetFileSystemEntries(Account, "*", SearchOption.AllDirectories).OrderBy(Function(e) e).ToArray()
    End Function

    Private Shared Function Json(text As String) As Dictionary(Of String, Object)
        ' MaxJsonLength is raised so that large result files are not rejected by the serializer's
        ' default length limit.
        Return New JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}.Deserialize(Of Dictionary(Of String, Object))(text)
    End Function

    Private Shared Function Values(list As Object, key As String) As IEnumerable(Of Object)
        ' Takes key's value from each object in a JSON array.
        Return DirectCast(list, ArrayList).Cast(Of Dictionary(Of String, Object)).Select(Function(d) d(key))
    End Function

    ''' <summary>
    ''' Text the program compressed: Base64 of GZip of UTF-8.
    ''' </summary>
    Friend Shared Function Unpack(file As String) As String
        ' Reverses the program's packing: Base64 text to bytes, GZip decompression, then UTF-8
        ' text.
        Using zip As New GZipStream(New MemoryStream(Convert.FromBase64String(IO.File.ReadAllText(file))), CompressionMode.Decompress),
              reader As New StreamReader(zip, Encoding.UTF8)
            Return reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' A sample model's JSON, after its preview header (format: stubs/CSiAPI/OAPI.vb).
    ''' </summary>
    Private Shared Function ReadSample(sample As String) As Dictionary(Of String, Object)
        Dim bytes = File.ReadAllBytes(Path.Combine(Samples, sample))
        ' The JSON starts right after the preview, e.g. a preview length of 1000 puts it at byte
        ' 1052.
        Dim start = 52 + BitConverter.ToInt32(bytes, 48)
        Return Json(Encoding.UTF8.GetString(bytes, start, bytes.Length - start))
    End Function

    ''' <summary>
    ''' An image's size and pixels, as text.
    ''' </summary>
    Private Shared Function Pixels(image As Byte()) As String
        Using bmp As New Bitmap(New MemoryStream(image))
            ' Size first, then each pixel's ARGB row by row with a comma after each, so any size
            ' or pixel difference makes the strings differ.
            Return bmp.Size.ToString() & String.Concat(From y In Enumerable.Range(0, bmp.Height) From x In Enumerable.Range(0, bmp.Width) Select bmp.GetPixel(x, y).ToArgb() & ",")
        End Using
    End Function

    Private Shared Function Preview(sample As String) As Byte()
        Dim bytes = File.ReadAllBytes(Path.Combine(Samples, sample))
        ' Same header as ReadSample: the preview is the length-field bytes starting at 52.
        Return bytes.Skip(52).Take(BitConverter.ToInt32(bytes, 48)).ToArray()
    End Function

#End Region
End Class

''' <summary>
''' Installs of ETABS and SAP2000 as their installers register them, through the RegisterHost
''' command in stubs/.
''' </summary>
Friend Module Hosts
    ''' <summary>
    ''' The registry key the program reads, kept by Mono as a folder tree; RemoveAll lists its
    ''' subfolders.
    ''' </summary>
    Private ReadOnly Uninstall As String = "/etc/mono/registry/LocalMachine/software/microsoft/windows/currentversion/uninstall"

    Public Sub Register(host As String, version As Integer)
        ' Passes "<host> <version>", e.g. "ETABS 21".
        RegisterHost(host & " " & version)
    End Sub

    ''' <summary>
    ''' Removes every registered host, leaving the uninstall key the program reads (cETABSInfo fails
    ''' where there is none, as on a machine that never had an installer).
    ''' </summary>
    Public Sub RemoveAll()
        ' When the key is missing, registering and then removing a host at version 1 leaves the
        ' key in place but empty.
        If Not Directory.Exists(Uninstall) Then
            Register("ETABS", 1)
            RegisterHost("--remove ETABS 1")
        End If
        For Each entry In Directory.GetDirectories(Uninstall)
            Dim parts = Path.GetFileName(entry).Split(" "c)
            ' Only entries named with three parts starting "csi" are removed, e.g. "csi ETABS 21"
            ' gives "--remove ETABS 21"; others stay.
            If parts.Length = 3 AndAlso parts(0) = "csi" Then RegisterHost("--remove " & parts(1) & " " & parts(2))
        Next
    End Sub

    Private Sub RegisterHost(args As String)
        Dim exe = Path.Combine(StandIns.Root, "stubs", "RegisterHost", "bin", "Debug", "net48", "RegisterHost.exe")
        Using p = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' Reading the output to the end before WaitForExit keeps the child from blocking on a
            ' full output pipe.
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' A non-zero exit throws, naming the arguments.
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("RegisterHost " & args)
        End Using
    End Sub
End Module
