Imports System.Web.Script.Serialization

''' <summary>
''' The rules an upload rests on, without the UI: the outcome of an extraction's status messages,
''' the files written for the cloud, and the choice of the installed host.
''' </summary>
<Collection("Program")>
Public Class UploadRulesTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a fresh folder under StandIns.Work, and the constructor points
    ''' xAppViewer.TempPath at it so that the files the program writes land where the assertions
    ''' read them.
    ''' </summary>
    Private ReadOnly m_Dir As String = Path.Combine(StandIns.Work, "rules")
    ''' <summary>
    ''' Read at construction, before the constructor changes TempPath, so that Dispose can restore
    ''' the shared value for the other classes in the "Program" collection.
    ''' </summary>
    Private ReadOnly m_TempPath As String = xAppViewer.TempPath

    Public Sub New()
        ' Deleting first keeps files from an earlier run from satisfying an assertion; True
        ' removes the contents too.
        If Directory.Exists(m_Dir) Then Directory.Delete(m_Dir, True)
        Directory.CreateDirectory(m_Dir)
        xAppViewer.TempPath = m_Dir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Undoes the shared static state these tests change: TempPath here, AppType through
        ' Outcome, and the hosts registered by the version test.
        xAppViewer.TempPath = m_TempPath
        xAppViewer.AppType = eApp.ETABS
        Hosts.RemoveAll()
    End Sub

    ''' <summary>
    ''' Takes alternating text and kind pairs, e.g. ("w1", Warning, "w2", Warning) adds two
    ''' messages; an odd count makes messages(i + 1) throw. AppType is set first because the
    ''' critical outcome names the model kind (see the SAP2000 check).
    ''' </summary>
    Private Shared Function Outcome(appType As eApp, ParamArray messages() As Object) As cImportMessage
        xAppViewer.AppType = appType
        Dim log As New cStatusLog("model.edb")
        For i As Integer = 0 To messages.Length - 1 Step 2
            log.AddMessage(CStr(messages(i)), CType(messages(i + 1), eMessageType))
        Next
        Return log.FinalOutCome()
    End Function

    <Fact>
    Public Sub FinalOutcomeTakesTheWorstKindAndCountsWarnings()
        ' With no messages at all the outcome is OK.
        Dim r = Outcome(eApp.ETABS)
        Assert.Equal({"Process completed.", "OK"}, {r.Message, r.MsgType.ToString})
        ' A warning with empty text does not count, so the user stop decides the outcome.
        r = Outcome(eApp.ETABS, "stopped", eMessageType.UserActionCrical, "", eMessageType.Warning)
        Assert.Equal({"User terminated the process. ", "UserActionCrical"}, {r.Message, r.MsgType.ToString})
        ' Once a warning has text, the outcome is Warning with a count of 1, even though a
        ' UserActionCrical message was logged.
        r = Outcome(eApp.ETABS, "stopped", eMessageType.UserActionCrical, "w1", eMessageType.Warning)
        Assert.Equal({"Process completed, with 1 warning.", "Warning"}, {r.Message, r.MsgType.ToString})
        ' The same text again counts once, whatever its kind.
        r = Outcome(eApp.ETABS, "w1", eMessageType.Warning, "w2", eMessageType.Warning, "w1", eMessageType.CricalError)
        ' The repeat of "w1" as CricalError leaves the outcome at Warning, so the repeat's kind
        ' has no effect.
        Assert.Equal({"Process completed, with 2 warnings.", "Warning"}, {r.Message, r.MsgType.ToString})
        ' A distinct critical error outranks both the warning and the user stop.
        r = Outcome(eApp.ETABS, "w1", eMessageType.Warning, "broken", eMessageType.CricalError, "stopped", eMessageType.UserActionCrical)
        Assert.Equal(eMessageType.CricalError, r.MsgType)
        Assert.StartsWith("Could not extract data.", r.Message)
        Assert.Contains("ETABS model", r.Message)
        Assert.Contains("SAP2000 model", Outcome(eApp.SAP2000, "broken", eMessageType.CricalError).Message)
    End Sub

    <Fact>
    Public Sub ModelAndResultFilesHoldCompressedJsonWithoutDefaults()
        Dim io As New cResultsIO
        ' Per the expected keys, O1 {0,0,0}, O2 {0,0,0} and CP 10 are left out of the JSON, while
        ' O1 {0,0,0.5} and CP 8 are written.
        Dim plain As New cFrameObject With {.N = "F1", .O1 = {0, 0, 0}, .O2 = {0, 0, 0}, .CP = 10, .SN = "Story1"}
        Dim moved As New cFrameObject With {.N = "F2", .O1 = {0, 0, 0.5}, .O2 = {0, 0, 0}, .CP = 8, .SN = "Story1"}
        Dim concrete As New cMaterial With {.N = "C30", .E = 33000000.0, .A = 0}
        ' A of 0 is dropped from the concrete entry; A of 0.000012 is kept for steel.
        Dim steel As New cMaterial With {.N = "S355", .E = 210000000.0, .A = 0.000012}
        io.SaveETABSModel("1", "M", New With {.Frames = {plain, moved}, .Materials = {concrete, steel}})
        ' The model goes to TempPath\M\Structural\M.txt as Base64 of GZip of JSON, which Unpack
        ' reverses.
        Dim model = New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(UploadTests.Unpack(Path.Combine(m_Dir, "M", "Structural", "M.txt")))
        ' Joins each object's keys in order, so each assertion checks both which keys are present
        ' and their sequence.
        Dim keys = Function(list As Object) DirectCast(list, ArrayList).Cast(Of Dictionary(Of String, Object)).Select(Function(d) String.Join(",", d.Keys))
        Assert.Equal({"N,PJ,PK,XS,SN,A", "N,PJ,PK,XS,O1,CP,SN,A"}, keys(model("Frames")))
        Assert.Equal({"N,Type,E,U,G,W,M", "N,Type,E,U,A,G,W,M"}, keys(model("Materials")))

        io.SaveResults("1", "M", "JointDisplacements", "Dead", New List(Of Double) From {1.5, -2})
        ' The result list goes to Results\<case>\<name>.txt as a bare JSON array; -2 is written
        ' without a fraction.
        Assert.Equal("[1.5,-2]", UploadTests.Unpack(Path.Combine(m_Dir, "M", "Results", "Dead", "JointDisplacements.txt")))
    End Sub

    <Fact>
    Public Sub CompressFileRenamesTheCompressedCopyOrKeepsTheSource()
        Dim source = Path.Combine(m_Dir, "a.json")
        File.WriteAllText(source, "{""x"":1}")
        ' With True, the source is removed and the compressed copy takes the given extension.
        cResultsIO.CompressFile(source, True, ".dat")
        Assert.False(File.Exists(source))
        Assert.Equal("{""x"":1}", UploadTests.Unpack(Path.Combine(m_Dir, "a.dat")))

        File.WriteAllText(source, "{""y"":2}")
        cResultsIO.CompressFile(source, False, ".dat")
        Assert.True(File.Exists(source))
        ' With False, the source stays and the copy is a.gz; the ".dat" passed in is not used.
        Assert.Equal("{""y"":2}", UploadTests.Unpack(Path.Combine(m_Dir, "a.gz")))
    End Sub

    <Fact>
    Public Sub TheNewestInstalledVersionComesFirst()
        ' Versions are registered out of order (19, 21, 20), so the result must come from sorting,
        ' not from registration order.
        Hosts.RemoveAll()
        For Each v In {19, 21, 20}
            Hosts.Register("ETABS", v)
        Next
        Hosts.Register("SAP2000", 19)
        Hosts.Register("SAP2000", 22)
        Dim etabs = New cETABSInfo().FindAllInstalledVersions()
        Assert.Equal(21, etabs.First().VersionMajor)
        Assert.Equal(etabs.Select(Function(v) v.VersionMajor).OrderByDescending(Function(v) v), etabs.Select(Function(v) v.VersionMajor))
        Assert.All(etabs, Sub(v) Assert.StartsWith("ETABS", v.DisplayName))
        ' SAP2000 is sorted the same way: 22 comes first, although 19 was registered before it.
        Assert.Equal(22, New cSAPInfo().FindInstalledVersionsOfSAP().First().VersionMajor)
    End Sub
End Class
