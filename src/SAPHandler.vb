' Opens a SAP2000 model through its OAPI, copies its geometry, materials, frame sections and
' selected analysis results into a cSAPModal, and writes per-load-case result files as streamed
' JSON. StartDataExtraction is the entry point. It gets a cSapModel by launching SAP2000 and
' opening the .sdb file, or by using an already attached object, switches to kN-m-C units, shows
' the upload options dialog, then calls ExtractSAPModel and, when allowed, GetAnalysisResults. The
' extract and save methods share the SapModel handle, myModal, tMsg and the point dictionary that
' ExtractPoints fills and the area and solid steps read. Option Compare Text makes every string =
' and <> in this file, lambdas included, ignore case. On exit the original units are restored and
' a separate thread closes SAP2000.
Option Compare Text

Imports System.IO
Imports SAP2000v1
Imports System.Threading
Imports System.Runtime.Remoting

''' <summary>
''' One instance serves one extraction run: fields collect state across the calls made from
''' StartDataExtraction, and ThreadToCloseSAP clears the SAP2000 handles at the end.
''' </summary>
Public Class SAPHandler : Implements IOAPIHandler

#Region "Variables"
    '================== SAP2000 related variables
    Private SAPObject As SAP2000v1.cOAPI
    ''' <summary>
    ''' Nothing until StartDataExtraction reads it from SAPObject, and set to Nothing again by
    ''' ThreadToCloseSAP; every extract method and most result writers call the OAPI through this
    ''' field.
    ''' </summary>
    Private SapModel As SAP2000v1.cSapModel
    ''' <summary>
    ''' Target of all geometry extraction: version, unit name, grid systems, materials, frame
    ''' sections, frames, area properties, slabs and solids are stored here, then passed whole to
    ''' BLogic.SaveETABSModel.
    ''' </summary>
    Public myModal As cSAPModal
    ''' <summary>
    ''' Filled only by ExtractLoads, which builds a new cLoads on each call.
    ''' </summary>
    Public myLoads As cLoads
    Public myResults As cResultsMain
    ''' <summary>
    ''' Keyed by point name. ExtractAreaObjects and ExtractSolids take corner points from here by
    ''' name, so ExtractPoints must run before them.
    ''' </summary>
    Private myModelPoints As Dictionary(Of String, cPoint)
    '=============== Temporary variables
    Private FrameStories As Dictionary(Of String, String)
    ''' <summary>
    ''' Holds the last OAPI return code during startup; a value of 1 is read as failure.
    ''' </summary>
    Private Status As Integer = 0
    '================ Class Level Shared for Logging
    Private _Logger As cLogger
    '================ Class Level Shared for Thread
    Private BLogic As cResultsIO
    ''' <summary>
    ''' Message log for the current run. Its FinalOutCome.MsgType is the worst outcome so far, and
    ''' it gates each later extraction step and the result pass.
    ''' </summary>
    Private tMsg As cStatusLog
    Private mWorker As System.ComponentModel.BackgroundWorker
#End Region

#Region "Initialization"
    ''' <summary>
    ''' Only stores the OAPI object and prepares empty containers; no SAP2000 call is made until
    ''' StartDataExtraction runs.
    ''' </summary>
    Sub New(inSAPObject As cOAPI, inVersion As String)
        SAPObject = inSAPObject
        SapModel = Nothing
        myModal = New cSAPModal
        myModal.Version = inVersion
        myResults = New cResultsMain
        myModelPoints = New Dictionary(Of String, cPoint)
        FrameStories = New Dictionary(Of String, String)
        Status = 0

        ' _Logger takes the per-item progress lines in the area, solid and result loops; the other
        ' steps log through xAppViewer.Logger.
        _Logger = New cLogger
        BLogic = New cResultsIO
    End Sub

#End Region

#Region "Main Sub"
    ''' <summary>
    ''' Returns tMsg with the messages of the run. A cancel rethrows cCancelProcessException, and
    ''' any other unexpected error rethrows after a critical message is added. A remoting error is
    ''' rethrown as a new RemotingException carrying only the connection failure text. Because of
    ''' this, callers must handle both a returned log and thrown exceptions.
    ''' </summary>
    Public Function StartDataExtraction(ByVal inThreadParam As cLaunchParam) As cStatusLog _
                                        Implements IOAPIHandler.StartDataExtraction
        ' Builds the model file from folder and id, e.g. folder "Models" and id "Bridge1" give
        ' "Models\Bridge1.sdb". It is built before ModelId is overwritten further down, so
        ' SaveImageFile still gets the original path.
        Dim mySAPModelPath As String = inThreadParam.ModeldPath & "\" & inThreadParam.ModelId & ".sdb"
        ' A new log per call keeps messages from an earlier run out of this result.
        tMsg = New cStatusLog(mySAPModelPath)
        ' Filled from the model before the switch to kN-m-C so that the Finally block can put the
        ' user's units back.
        Dim InUnits As eUnits

        Try
            ' In standalone mode this code starts SAP2000 and opens the file itself; in any other
            ' mode it uses the model already loaded in the attached SAP2000 object.
            If xAppViewer.ApplicationMode = eAppMode.STANDALONE Then
                xAppViewer.Logger.WriteLog("Launching SAP2000...", eLogType.Info, True, True)


                ' The first argument is left out so SAP2000 uses its default; the second asks for
                ' a visible window.
                Status = SAPObject.ApplicationStart(, True)
                ' An early Return still runs Finally, so the progress form is cleared and the
                ' close thread starts even when SAP2000 failed to launch.
                If Status = 1 Then
                    xAppViewer.WriteLog(xMessages.FailedToStartSAP2000)
                    tMsg.AddMessage(xMessages.FailedToStartSAP2000, eMessageType.CricalError)
                    Return tMsg
                End If

                ' The model handle is only valid once the application has started, so it is read
                ' here and not in the constructor.
                SapModel = SAPObject.SapModel

                '--------------------initialize model---------------------------
                Status = SapModel.InitializeNewModel()   '- must be first command issued -
                ' InitializeNewModel must precede OpenFile; a return of 1 ends the run with a
                ' critical message.
                If Status = 1 Then
                    xAppViewer.WriteLog(xMessages.FailedToInitializeModel)
                    tMsg.AddMessage(xMessages.FailedToInitializeModel, eMessageType.CricalError)
                    Return tMsg
                End If
                '-------------------Open the model------------------------------------
                xAppViewer.Logger.WriteLog(xMessages.OpenModel, eLogType.Info, True, True)

                ' Opens the .sdb built above; any result from here on is read in the units set
                ' below.
                Status = SapModel.File.OpenFile(mySAPModelPath)
                ' The Then branch is empty on purpose: any code other than 1 lets processing
                ' continue, and only 1 is treated as a failed open.
                If Status <> 1 Then
                Else

                    xAppViewer.WriteLog(xMessages.FailedToOpenModel)
                    tMsg.AddMessage(xMessages.FailedToOpenModel, eMessageType.CricalError)
                    Return tMsg
                End If
            Else
                ' In attached mode the only check is that an OAPI object was supplied; an
                ' exception there is logged and returned as a connection failure, not rethrown.
                Try
                    xAppViewer.Logger.WriteLog(String.Empty, eLogType.Info, True, False)
                    If IsNothing(SAPObject) Then
                        xAppViewer.WriteLog(xMessages.FailedToConnectSAP2000)
                        tMsg.AddMessage(xMessages.FailedToConnectSAP2000, eMessageType.CricalError)
                        Return tMsg
                    End If

                Catch ex As Exception
                    xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                    tMsg.AddMessage($"{xMessages.FailedToConnectSAP2000}. {ex.Message}", eMessageType.CricalError)
                    Return tMsg
                End Try

                ' Uses whatever model is open in the attached SAP2000; no file is opened in this
                ' mode.
                SapModel = SAPObject.SapModel
            End If

            ' myModal.Unit records the model's own unit setting as the enum name, while all values
            ' extracted below come in kN, m and C after SetPresentUnits.
            InUnits = SapModel.GetPresentUnits()
            myModal.Unit = InUnits.ToString
            SapModel.SetPresentUnits(eUnits.kN_m_C)

            xAppViewer.Logger.WriteLog(String.Empty, eLogType.Info, True, False)
            ' GetUploadSetting lists the completed load cases and shows the options dialog. False
            ' means the user closed it without OK, or the dialog failed, and the run ends with
            ' UserCanceled.
            If GetUploadSetting() Then
                '=========================== Geometry Extraction ============================
                xAppViewer.Logger.WriteLog(xMessages.StartingDataExtraction, eLogType.Info, True, False)
                ' Lets the UI thread paint the log line before the progress form is created.
                System.Windows.Forms.Application.DoEvents()

                ' The progress form is shared through xAppViewer. Every extraction loop polls its
                ' Cancel flag, and Finally closes it and sets it to Nothing.
                xAppViewer.ProgressBar = New fProgressControl
                xAppViewer.ProgressBar.Show()

                ' Geometry problems arrive as tMsg entries. Exceptions and cancellation propagate
                ' to the Catch blocks below.
                ExtractSAPModel(inThreadParam)

                '************ Results ********************
                If (tMsg.FinalOutCome.MsgType = eMessageType.OK _
                    Or tMsg.FinalOutCome.MsgType = eMessageType.Warning) _
                    AndAlso xAppViewer.UploadOptions.SelectedLoadCases.Count > 0 Then

                    ' Reached only when geometry ended OK or with warnings and the user picked at
                    ' least one load case.
                    xAppViewer.ProgressBar.Add(eGeometry.RESULTS)
                    ' From here ModelId carries the model name chosen in the dialog, so result
                    ' folders and the saved load case list are keyed the same way as
                    ' SaveETABSModel. The change is visible to the caller through inThreadParam.
                    inThreadParam.ModelId = xAppViewer.UploadOptions.ModelName

                    ' A failed result pass only adds a warning, so the geometry upload still
                    ' counts. The When filter lets cancellation skip this handler and reach the
                    ' outer cCancelProcessException catch.
                    Try
                        GetAnalysisResults(inThreadParam)
                        xAppViewer.ProgressBar.Remove(eGeometry.RESULTS, eMessageType.OK)
                    Catch ex As Exception When Not TypeOf ex Is cCancelProcessException
                        xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                        tMsg.AddMessage(xMessages.ResultNotUploaded, eMessageType.Warning)
                        ' After running out of memory on large result sets, a forced collection
                        ' frees the buffers left by the failed pass.
                        If TypeOf (ex) Is OutOfMemoryException Then
                            GC.Collect()
                        End If
                    End Try
                End If

                ' Runs after the result pass whether or not results were saved.
                Call xAppViewer.SaveImageFile(inThreadParam.UserId, xAppViewer.UploadOptions.ModelName, mySAPModelPath)

            Else
                ' UserActionCrical sets this outcome apart from the critical errors raised by
                ' failed OAPI calls.
                tMsg.AddMessage(xMessages.UserCanceled, eMessageType.UserActionCrical)
                Return tMsg
            End If

        Catch ex As cCancelProcessException
            ' A cancel is logged and recorded as critical, then rethrown, so the caller sees the
            ' exception and not the returned log.
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage(xMessages.UserCanceled, eMessageType.CricalError)
            Throw ex
        Catch ex As RemotingException
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            ' The original remoting message reaches only the log; the caller gets a
            ' RemotingException with the connection failure text.
            Throw New RemotingException(xMessages.FailedToConnectSAP2000)
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage(xMessages.ErrorWhileProcessing, eMessageType.CricalError)
            ' The form is closed here as well as in Finally; the null check in Finally makes the
            ' second close harmless.
            xAppViewer.ProgressBar?.Close()
            Throw ex
        Finally
            ' Always runs, also after an early Return, so no progress form stays open after the
            ' run.
            If Not IsNothing(xAppViewer.ProgressBar) Then
                xAppViewer.ProgressBar.Close()
                xAppViewer.ProgressBar = Nothing
            End If
            ' Puts back the units read at the start whenever a model handle exists.
            If Not IsNothing(SapModel) Then SapModel.SetPresentUnits(InUnits)
            ' SAP2000 is closed on a separate thread so this method can return without waiting.
            ' That thread sets SapModel and SAPObject to Nothing, so this handler cannot run
            ' another extraction afterwards.
            Dim closeThread As New Thread(AddressOf ThreadToCloseSAP)
            closeThread.Start()
        End Try

        ' Reached when no exception occurred; the caller reads the outcome from tMsg.
        Return tMsg
    End Function


    ''' <summary>
    ''' Steps run in a fixed order: grids and materials, then joints, then frames, then areas and
    ''' solids. After each of the first three steps a critical entry in tMsg ends the method without
    ''' saving. Joints must come before areas and solids, which look up corner points by name. The
    ''' model is saved only when every step has run.
    ''' </summary>
    Private Sub ExtractSAPModel(ByVal InParam As cLaunchParam)
        Try
            '================= Grid Systems
            Dim myGridSysCount As Integer = 0
            ' Left Nothing here; GetNameList replaces it with an array of myGridSysCount names.
            Dim myGridSysNames() As String = Nothing
            xAppViewer.Logger.WriteLog(xMessages.ExtractingGeometry, eLogType.Info, True, True)
            Try
                ' Grid extraction is optional, and failures here only add a warning, so later
                ' steps still run.
                If xAppViewer.UploadOptions.Grids Then
                    xAppViewer.ProgressBar.Add(eGeometry.GRIDS)
                    ' A return of 0 means the OAPI call succeeded; any other code adds a grid
                    ' warning and no grid systems.
                    If SapModel.CoordSys.GetNameList(myGridSysCount, myGridSysNames) = 0 Then
                        For Ind As Integer = 0 To myGridSysCount - 1
                            Dim csName As String = myGridSysNames(Ind)
                            Dim csType As String = String.Empty
                            ' Failed type lookups are skipped. csType is matched without regard to
                            ' case, and types other than Cylindrical and Cartesian are left out
                            ' with no message.
                            If SapModel.CoordSys.GetCoordSysType(csName, csType) <> 1 Then
                                Select Case csType
                                    Case "Cylindrical"
                                        Dim x As Double = 0
                                        Dim y As Double = 0
                                        Dim z As Double = 0
                                        Dim rz As Double = 0
                                        Dim ry As Double = 0
                                        Dim rx As Double = 0
                                        Dim RadialCount As Integer = 0
                                        ' These one-element arrays are only placeholders: the OAPI
                                        ' call takes them ByRef and replaces them with arrays
                                        ' sized to the returned counts.
                                        Dim RadialName(0) As String
                                        Dim RadialCoord(0) As Double
                                        Dim RadialActive(0) As Boolean
                                        Dim CartesianActive(0) As Boolean
                                        Dim RadialBubbleLoc(0) As String
                                        Dim CartesianBubbleLoc(0) As String
                                        Dim CirclularCount As Integer = 0
                                        Dim CartesianCount As Integer = 0
                                        Dim CirclularName(0) As String
                                        Dim CartesianName(0) As String
                                        Dim CirclularCoord(0) As Double
                                        Dim CartesianCoord(0) As Double
                                        Dim CirclularActive(0) As Boolean
                                        Dim CirclularBubbleLoc(0) As String
                                        Dim RadialId(0) As String
                                        Dim CirclularId(0) As String
                                        Dim CartesianId(0) As String
                                        Dim RadialdispID(0) As Integer
                                        Dim CirclulardispID(0) As Integer
                                        Dim CartesiandispID(0) As Integer
                                        ' The origin rotation comes back in the order rz, ry, rx.
                                        ' The grid system is added only when this call returns 0.
                                        If SapModel.CoordSys.GetCoordSysCylindrical(myGridSysNames(Ind), x, y, z, rz, ry, rx, RadialCount, CirclularCount, CartesianCount, RadialName, CirclularName,
                                         CartesianName, RadialCoord, CirclularCoord, CartesianCoord, RadialId, CirclularId, CartesianId, RadialActive, CirclularActive, CartesianActive, RadialBubbleLoc,
                                         CirclularBubbleLoc, CartesianBubbleLoc, RadialdispID, CirclulardispID, CartesiandispID) = 0 Then
                                            ' Radial lines go to XGrd, circular lines to YGrd and
                                            ' cartesian lines to ZGrd, so a consumer must check
                                            ' GridType to read the axes correctly.
                                            Dim RadialLines As New List(Of cGridLine)
                                            Dim CirclualarLines As New List(Of cGridLine)
                                            Dim CartesianLines As New List(Of cGridLine)
                                            ' Each count comes from the same call, so indexes 0 to
                                            ' count-1 stay inside the returned arrays; a count of
                                            ' 0 yields an empty list.
                                            For GridCount As Integer = 0 To RadialCount - 1
                                                RadialLines.Add(New cGridLine(RadialName(GridCount), RadialCoord(GridCount), RadialActive(GridCount), RadialBubbleLoc(GridCount)))
                                            Next
                                            For GridCount As Integer = 0 To CirclularCount - 1
                                                CirclualarLines.Add(New cGridLine(CirclularName(GridCount), CirclularCoord(GridCount), CirclularActive(GridCount), CirclularBubbleLoc(GridCount)))
                                            Next
                                            For GridCount As Integer = 0 To CartesianCount - 1
                                                CartesianLines.Add(New cGridLine(CartesianName(GridCount), CartesianCoord(GridCount), CartesianActive(GridCount), CartesianBubbleLoc(GridCount)))
                                            Next
                                            ' Name, origin, rotations and the three line lists
                                            ' make up one cGridSystem per cylindrical system read.
                                            myModal.GridSystems.Add(New cGridSystem With {
                                            .Name = myGridSysNames(Ind),
                                            .X = x,
                                            .Y = y,
                                            .Z = z,
                                            .Rx = rx,
                                            .Ry = ry,
                                            .Rz = rz,
                                            .XGrd = RadialLines,
                                            .YGrd = CirclualarLines,
                                            .ZGrd = CartesianLines,
                                            .GridType = eGridSystemType.Cylindrical
                                        })
                                        End If

                                    Case "Cartesian"
                                        ' These outputs mirror the cylindrical branch, but the
                                        ' lines are plain X, Y and Z grid lines.
                                        Dim X As Double = 0, Y As Double = 0, Z As Double = 0
                                        Dim RX As Double = 0, RY As Double = 0, RZ As Double = 0
                                        Dim XCount As Integer = 0
                                        Dim YCount As Integer = 0
                                        Dim ZCount As Integer = 0
                                        Dim XName(0) As String
                                        Dim YName(0) As String
                                        Dim ZName(0) As String
                                        Dim XCoord(0) As Double
                                        Dim YCoord(0) As Double
                                        Dim ZCoord(0) As Double
                                        Dim XId(0) As String
                                        Dim YId(0) As String
                                        Dim ZId(0) As String
                                        Dim XActive(0) As Boolean
                                        Dim YActive(0) As Boolean
                                        Dim ZActive(0) As Boolean
                                        Dim XBubbleLoc(0) As String
                                        Dim YBubbleLoc(0) As String
                                        Dim ZBubbleLoc(0) As String
                                        Dim XdispID(0) As Integer
                                        Dim YdispID(0) As Integer
                                        Dim ZdispID(0) As Integer


                                        ' Its return code is not tested, so the system is added
                                        ' with whatever the call left in the counts and arrays.
                                        SapModel.CoordSys.GetCoordSys_2(myGridSysNames(Ind), X, Y, Z, RZ, RY, RX, XCount, YCount, ZCount, XName, YName, ZName, XCoord, YCoord, ZCoord, XId, YId, ZId, XActive, YActive, ZActive, XBubbleLoc, YBubbleLoc, ZBubbleLoc, XdispID, YdispID, ZdispID)
                                        ' One cGridLine per returned line keeps its name,
                                        ' coordinate, active flag and bubble location.
                                        Dim XLines As New List(Of cGridLine)
                                        Dim YLines As New List(Of cGridLine)
                                        Dim ZLines As New List(Of cGridLine)
                                        For GridCount As Integer = 0 To XCount - 1
                                            XLines.Add(New cGridLine(XName(GridCount), XCoord(GridCount), XActive(GridCount), XBubbleLoc(GridCount)))
                                        Next
                                        For GridCount As Integer = 0 To YCount - 1
                                            YLines.Add(New cGridLine(YName(GridCount), YCoord(GridCount), YActive(GridCount), YBubbleLoc(GridCount)))
                                        Next
                                        For GridCount As Integer = 0 To ZCount - 1
                                            ZLines.Add(New cGridLine(ZName(GridCount), ZCoord(GridCount), ZActive(GridCount), ZBubbleLoc(GridCount)))
                                        Next
                                        myModal.GridSystems.Add(New cGridSystem With {
                                            .Name = myGridSysNames(Ind),
                                            .X = X,
                                            .Y = Y,
                                            .Z = Z,
                                            .Rx = RX,
                                            .Ry = RY,
                                            .Rz = RZ,
                                            .GridType = eGridSystemType.Cartesian,
                                            .XGrd = XLines,
                                            .YGrd = YLines,
                                            .ZGrd = ZLines
                                        })
                                End Select

                            End If
                        Next
                    Else
                        ' A failed name list downgrades to a warning; geometry extraction carries
                        ' on without grids.
                        tMsg.AddMessage(xMessages.FailedToExtractGrid, eMessageType.Warning)
                    End If
                End If
            Catch ex As Exception
                ' Any exception while reading grids is also only a warning, so a bad coordinate
                ' system does not stop the upload.
                xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                tMsg.AddMessage(xMessages.FailedToExtractGrid, eMessageType.Warning)
            End Try
            '=============== Extract Material Data
            ExtractMaterial()

            ' GRIDS is removed with the worst outcome so far, which also covers material warnings
            ' added just before.
            xAppViewer.ProgressBar.Remove(eGeometry.GRIDS, tMsg.FinalOutCome.MsgType)
            ' A critical entry already in tMsg stops here, before any joints are read.
            If tMsg.FinalOutCome.MsgType = eMessageType.CricalError Then
                Exit Sub
            End If

            '=============== Extract Joint Data
            xAppViewer.ProgressBar.Add(eGeometry.Joints)
            ' Fills myModelPoints, which the area and solid steps need; a failed name list adds a
            ' critical message.
            ExtractPoints()
            xAppViewer.ProgressBar.Remove(eGeometry.Joints, eMessageType.OK)

            ' If points could not be listed, frames, areas and the save are skipped.
            If tMsg.FinalOutCome.MsgType = eMessageType.CricalError Then
                Exit Sub
            End If

            '================ Extract frame data
            xAppViewer.ProgressBar.Add(eGeometry.FRAMES)
            ' Frame errors are caught inside ExtractFrames and logged as critical; only
            ' cancellation propagates from it.
            ExtractFrames()
            xAppViewer.ProgressBar.Remove(eGeometry.FRAMES, eMessageType.OK)

            ' A critical frame failure ends extraction here, so an incomplete frame set is never
            ' saved.
            If tMsg.FinalOutCome.MsgType = eMessageType.CricalError Then
                Exit Sub
            End If

            '============ Extract area and link data
            If xAppViewer.UploadOptions.AreaObjects Then
                ' Area properties, area objects and solids depend on the one AreaObjects option.
                xAppViewer.ProgressBar.Add(eGeometry.AREAOBJECTS)
                ExtractAreaObjects()
                xAppViewer.ProgressBar.Remove(eGeometry.AREAOBJECTS, eMessageType.OK)

                '============= Extract solid data
                ExtractSolids()
                ' ExtractSolids adds the Solids progress item only when the model has solids.
                xAppViewer.ProgressBar.Remove(eGeometry.Solids, eMessageType.OK)
            End If

            xAppViewer.Logger.WriteLog(xMessages.ModelExtractionComplete, eLogType.Info, True, True)
            xAppViewer.Logger.WriteLog(xMessages.SavingModelGeometry, eLogType.Info, True, False)
            ' Persists myModal under the user id and the model name chosen in the dialog.
            BLogic.SaveETABSModel(InParam.UserId, xAppViewer.UploadOptions.ModelName, myModal)

        Catch ex As cCancelProcessException
            ' Cancellation is logged and rethrown unchanged, so StartDataExtraction can report it
            ' as a user cancel.
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            Throw ex
        Catch ex As Exception
            ' Other errors, for example a missing corner point during area lookup, are logged and
            ' rethrown; StartDataExtraction turns them into a critical ErrorWhileProcessing.
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            Throw ex
        End Try
    End Sub

#End Region

#Region "Get Bridge Properties"
    '=============== Extract Points/Joints
    Private Sub ExtractPoints()
        ' Reads every point object's global coordinates and restraints into myModelPoints, and
        ' polls cancellation after each point.
        Dim myPointCount As Integer = 0
        Dim myPointNames() As String = Nothing

        xAppViewer.Logger.WriteLog(xMessages.ExtractingPoints, eLogType.Info, True, True)

        ' When the name list fails, no points are stored and a critical message stops the later
        ' geometry steps.
        If SapModel.PointObj.GetNameList(myPointCount, myPointNames) = 0 Then
            xAppViewer.Logger.WriteLog($"{xMessages.TotalPoints}={myPointCount}", eLogType.Info, True, False)

            For Ind As Integer = 0 To myPointCount - 1
                ' The count shown starts at 0, so with 10 points the log goes from "0 out of 10"
                ' to "9 out of 10".
                xAppViewer.Logger.WriteLog(String.Format("{0} out of {1} joints extracted.", Ind, myPointCount), eLogType.Info, True, False)
                Dim myRestraintVal() As Boolean = Nothing
                Dim pName As String = String.Empty
                Dim pX As Double = 0, pY As Double = 0, pZ As Double = 0

                pName = myPointNames(Ind)
                ' Coordinates come back in kN-m-C working units; return codes of these two calls
                ' are not checked.
                SapModel.PointObj.GetCoordCartesian(pName, pX, pY, pZ)
                SapModel.PointObj.GetRestraint(pName, myRestraintVal)
                Dim mPoint As cPoint

                ' A point counts as restrained when any returned flag is True. Only restrained
                ' points have their coordinates passed through cCommon.FormatValue with 5 and keep
                ' the flag array; free points keep the raw values.
                If Not myRestraintVal Is Nothing AndAlso myRestraintVal.ToList.Contains(True) Then
                    mPoint = New cPoint(pName, cCommon.FormatValue(pX, 5), cCommon.FormatValue(pY, 5), cCommon.FormatValue(pZ, 5), myRestraintVal)
                    mPoint.Restraint = True
                Else
                    mPoint = New cPoint(pName, pX, pY, pZ)
                    mPoint.Restraint = False
                End If

                ' Dictionary.Add throws on a repeated name, and with no handler in this method the
                ' exception aborts the geometry step.
                myModelPoints.Add(pName, mPoint)

                ' Checked once per point so a cancel takes effect within one iteration.
                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException
                End If
            Next

        Else
            tMsg.AddMessage(xMessages.FailedToExtractPoints, eMessageType.CricalError)
        End If


    End Sub
    '=============== Extract Frames Objects
    Private Sub ExtractFrames()
        ' Turns each frame object into a cFrameObject with end points, section index, local axis
        ' angle and insertion offsets. Section properties are cached in myModal.FrameSections so
        ' each section name is read only once. The working variables below are declared once and
        ' overwritten on every iteration.
        Dim myFrameCount As Integer = 0
        Dim myFrames() As String = Nothing
        Dim SectionName As String = Nothing
        Dim CardinalPoint As Integer = 0
        Dim OffsetCSys As String = "Global"
        Dim Point1 As String = String.Empty
        Dim Point2 As String = String.Empty
        Dim X1 As Double = 0, Y1 As Double = 0, Z1 As Double = 0
        Dim X2 As Double = 0, Y2 As Double = 0, Z2 As Double = 0
        Dim Mirror2, StiffTransform As Boolean
        ' Four-element buffers for the insertion offsets; GetInsertionPoint fills them ByRef.
        Dim Offset1() As Double = New Double(3) {}
        Dim Offset2() As Double = New Double(3) {}
        Dim AutoSelect As String = Nothing
        Dim Orient As Double = 0
        Dim Advanced As Boolean = False
        Try

            xAppViewer.Logger.WriteLog(xMessages.ExtractingFrames, eLogType.Info, True, True)

            ' The return code is not tested; if the call fails, myFrameCount stays 0 and no frames
            ' are added.
            SapModel.FrameObj.GetNameList(myFrameCount, myFrames)
            For Ind As Integer = 0 To myFrameCount - 1
                xAppViewer.Logger.WriteLog(String.Format("{0} out of {1} frames extracted.", Ind, myFrameCount), eLogType.Info, True, False)

                ' Names are trimmed before use in every later OAPI call for this frame.
                Dim FrameName As String = myFrames(Ind).Trim
                SapModel.FrameObj.GetPoints(FrameName, Point1, Point2)
                SapModel.PointObj.GetCoordCartesian(Point1, X1, Y1, Z1)
                SapModel.PointObj.GetCoordCartesian(Point2, X2, Y2, Z2)
                ' End points are built from the raw coordinates of the frame's own joints, not
                ' taken from myModelPoints, so they do not carry restraint data.
                Dim StartPt As New cPoint(Point1, X1, Y1, Z1)
                Dim EndPt As New cPoint(Point2, X2, Y2, Z2)

                ' Cardinal point and both end offsets go to SetInsertionPoints below.
                SapModel.FrameObj.GetInsertionPoint(FrameName, CardinalPoint, Mirror2, StiffTransform, Offset1, Offset2, OffsetCSys)

                SapModel.FrameObj.GetSection(FrameName, SectionName, AutoSelect)
                SapModel.FrameObj.GetLocalAxes(FrameName, Orient, Advanced)

                Dim SectionId As Integer = 0

                ' Finds a cached section by name; under Option Compare Text this match ignores
                ' case.
                Dim mySection As cPropFrameXS = myModal.FrameSections.Find(Function(g) g.N = SectionName)

                ' Frames with no section, or with the section named None, are not added to
                ' myModal.Frames at all.
                If SectionName <> "None" And Not String.IsNullOrEmpty(SectionName) Then
                    If mySection Is Nothing Then
                        ' A new section is appended, so its index is Count - 1. For example, the
                        ' third distinct section gets index 2, which the frame stores as the text
                        ' "2".
                        Dim mSection As cPropFrameXS = GetFrameSection(SectionName, FrameName)
                        myModal.FrameSections.Add(mSection)
                        SectionId = myModal.FrameSections.Count - 1
                    Else
                        ' An existing section reuses its list position, so frames refer to
                        ' sections by index and not by name.
                        SectionId = myModal.FrameSections.IndexOf(mySection)
                    End If
                    Dim myFrame As New cFrameObject(FrameName, SectionId.ToString, StartPt, EndPt, Orient)
                    ' Insertion data is stored after construction; SetInsertionPoints takes the
                    ' raw offset arrays and the cardinal point.
                    myFrame.SetInsertionPoints(Offset1, Offset2, CardinalPoint)

                    myModal.Frames.Add(myFrame)
                    '============= Cancel Progress
                    If xAppViewer.ProgressBar.Cancel Then
                        Throw New cCancelProcessException
                    End If
                End If


            Next
        Catch ex1 As cCancelProcessException
            ' Cancellation passes straight through so it is not reported as a frame failure.
            Throw ex1
        Catch ex As Exception
            ' Any other error stops the loop; frames added so far remain, but the critical message
            ' ends ExtractSAPModel before saving.
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage($"{xMessages.FailedExtractingFrames} {ex.Message}", eMessageType.CricalError)
        End Try
    End Sub

    '================ Extract Area Objects
    Private Sub ExtractAreaObjects()
        ' Works in two passes: area properties go to PropAreas, then each area object goes to
        ' Slabs with its property name and corner points. Both lists are replaced on every call.
        ' Failed name lists only add warnings.
        Dim myNumberNames As Integer = 0
        Dim myAreaNames() As String = Nothing
        Dim MatProp As String = String.Empty
        Dim Thickness As Double
        Dim Color As Integer
        Dim Notes As String = String.Empty
        Dim GUID As String = String.Empty
        Dim PropType As Integer = 0

        ' The list is replaced, not appended, so a repeated call does not duplicate properties.
        myModal.PropAreas = New List(Of cPropArea)
        If SapModel.PropArea.GetNameList(myNumberNames, myAreaNames, PropType) = 0 Then
            xAppViewer.Logger.WriteLog(xMessages.ExtractingAreaObject, eLogType.Info, True, True)
            xAppViewer.Logger.WriteLog($"{xMessages.TotalAreasObjects}={myNumberNames}", eLogType.Info, True, False)

            xAppViewer.Logger.WriteLog(xMessages.ExtractingAreaObject, eLogType.Info, True, True)

            For i As Integer = 0 To myNumberNames - 1
                Dim myObj As New cPropArea
                Dim myAreaTyp As Integer = -1
                Dim ShellType As Integer
                Dim DrillingDOF As Boolean
                Dim MatAngle As Double
                Dim BendThick As Double
                Dim Incompatible As Boolean
                Dim LayerCount As Integer
                Dim LayerNameArray() As String = Nothing
                Dim DistArray() As Double = Nothing
                Dim ThicknessArray() As Double = Nothing
                Dim LayerTypeArray() As Integer = Nothing
                Dim MaterialNameArray() As String = Nothing
                Dim MatAngleArray() As Double = Nothing
                Dim S11TypeArray() As Integer = Nothing
                Dim S22TypeArray() As Integer = Nothing
                Dim S12TypeArray() As Integer = Nothing
                Dim NumberIntPtsArray() As Integer = Nothing
                myObj.N = myAreaNames(i)
                ' The type code picks the branch below; any code other than 1, 2 or 3 leaves the
                ' property out of PropAreas.
                SapModel.PropArea.GetTypeOAPI(myAreaNames(i), myAreaTyp)

                Select Case myAreaTyp
                    Case 1 ' Shell
                        ' Fills Thickness and BendThick for a plain shell.
                        SapModel.PropArea.GetShell_1(myAreaNames(i), ShellType, DrillingDOF, MatProp, MatAngle, Thickness, BendThick, Color, Notes, GUID)
                        ' For a layered shell the stored thickness becomes the thickest single
                        ' layer, e.g. layers of 0.2 and 0.05 give 0.2, and not their sum.
                        If SapModel.PropArea.GetShellLayer_1(myAreaNames(i), LayerCount, LayerNameArray, DistArray, ThicknessArray, LayerTypeArray, NumberIntPtsArray, MaterialNameArray, MatAngleArray, S11TypeArray, S22TypeArray, S12TypeArray) = 0 Then
                            Thickness = ThicknessArray.Max
                        End If

                        ' Typ keeps the OAPI type code as text: "1" shell, "2" plane, "3" asolid.
                        myObj.Typ = "1"
                        myObj.T = Thickness
                        myObj.B = BendThick
                        myModal.PropAreas.Add(myObj)
                    Case 2 ' Plane
                        Dim PlaneType As Integer
                        ' Plane properties store only their thickness; B stays unset.
                        SapModel.PropArea.GetPlane(myAreaNames(i), PlaneType, MatProp, MatAngle, Thickness, Incompatible, Color, Notes, GUID)
                        myObj.Typ = "2"
                        myObj.T = Thickness
                        myModal.PropAreas.Add(myObj)
                    Case 3 ' Asolid
                        Dim AsolidArc As Double
                        Dim CSys As String = String.Empty
                        ' Asolid properties have no thickness; the arc value is stored in A.
                        SapModel.PropArea.GetAsolid(myAreaNames(i), MatProp, MatAngle, AsolidArc, Incompatible, CSys, Color, Notes, GUID)
                        myObj.Typ = "3"
                        myObj.A = AsolidArc
                        myModal.PropAreas.Add(myObj)
                End Select
                ' Cancellation is polled once per property.
                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException
                End If
            Next
            ' Slabs is replaced before the object pass so only areas read now are kept.
            myModal.Slabs = New List(Of cSlab)
            ' Reuses myNumberNames and myAreaNames, so the property names from the first pass are
            ' overwritten here.
            If SapModel.AreaObj.GetNameList(myNumberNames, myAreaNames) = 0 Then
                xAppViewer.Logger.WriteLog($"{xMessages.TotalAreasObjects}={myNumberNames}", eLogType.Info, True, False)
                '================= Quad Element of the Shell
                For ind As Integer = 0 To myNumberNames - 1
                    ' Progress lines count from 0, as in the other extraction loops.
                    _Logger.WriteLog(String.Format("{0} out of {1} shells extracted.", ind, myNumberNames), eLogType.Info, True, False)
                    Dim myPointCount As Integer = 0
                    Dim myPointNames() As String = Nothing
                    Dim SectionName As String = String.Empty
                    Dim mySlab As New cSlab
                    mySlab.N = myAreaNames(ind)

                    ' An area whose points cannot be read is left out of Slabs without a message.
                    If SapModel.AreaObj.GetPoints(myAreaNames(ind), myPointCount, myPointNames) = 0 Then
                        ' PN holds the property name, while frames hold a section index.
                        SapModel.AreaObj.GetProperty(myAreaNames(ind), SectionName)
                        mySlab.PN = SectionName
                        For Count As Integer = 0 To myPointCount - 1
                            ' Each corner is taken from myModelPoints; a name that is not there
                            ' throws KeyNotFoundException, which aborts the whole geometry step.
                            Dim myPoint As cPoint = myModelPoints(myPointNames(Count))
                            mySlab.PT.Add(myPoint)
                        Next

                        myModal.Slabs.Add(mySlab)
                    End If

                    ' Cancellation is polled for every area, whether or not it was added.
                    If xAppViewer.ProgressBar.Cancel Then
                        Throw New cCancelProcessException
                    End If

                Next
            Else
                ' Area properties may already be in PropAreas when only the object list fails.
                tMsg.AddMessage(xMessages.FailedExtractingArea, eMessageType.Warning)
            End If

        Else
            ' When the property list fails, neither properties nor area objects are read.
            tMsg.AddMessage(xMessages.FailedExtractingArea, eMessageType.Warning)
        End If
    End Sub

    Private Sub ExtractSolids()
        ' Reads each solid's corner point names and links them to the joints already in
        ' myModelPoints. The Solids list is always replaced, even when the model has none.
        Dim myNumberNames As Integer = 0
        Dim mySolidNames() As String = Nothing

        myModal.Solids = New List(Of cSolid)

        ' Needs a successful call and at least one solid; otherwise nothing is logged and no
        ' progress item is added.
        If SapModel.SolidObj.GetNameList(myNumberNames, mySolidNames) = 0 AndAlso myNumberNames > 0 Then

            xAppViewer.ProgressBar.Add(eGeometry.Solids)

            xAppViewer.Logger.WriteLog(xMessages.ExtractingSolids, eLogType.Info, True, True)
            xAppViewer.Logger.WriteLog($"{xMessages.TotalSolids}={myNumberNames}", eLogType.Info, True, False)

            xAppViewer.Logger.WriteLog(xMessages.ExtractingSolids, eLogType.Info, True, True)

            For ind As Integer = 0 To myNumberNames - 1
                _Logger.WriteLog(String.Format("{0} out of {1} solids extracted.", ind, myNumberNames), eLogType.Info, True, False)
                ' Eight slots for the corners; GetPoints may replace the array, and the loop below
                ' follows its actual Length.
                Dim myPointNames(7) As String
                Dim SolidName As String = mySolidNames(ind)

                ' A solid whose points cannot be read is left out without a message.
                If SapModel.SolidObj.GetPoints(SolidName, myPointNames) = 0 Then
                    Dim mySolid As New cSolid
                    mySolid.N = SolidName

                    For Ind2 As Integer = 0 To myPointNames.Length - 1
                        ' As with areas, a corner missing from myModelPoints throws
                        ' KeyNotFoundException.
                        Dim myPoint As cPoint = myModelPoints(myPointNames(Ind2))
                        mySolid.PT.Add(myPoint)
                    Next

                    myModal.Solids.Add(mySolid)

                End If

                ' Polled once per solid, whether or not it was added.
                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException
                End If

            Next
        End If

    End Sub


#End Region


#Region "Get Loads"
    '================ Extract Loads
    Private Sub ExtractLoads(inUploadOption As cUploadOptions)
        ' Reads frame distributed, frame point, frame temperature and joint displacement loads for
        ' the group ALL, each only when its option is set. The same output arrays are reused by
        ' every call. A failed call adds a warning and leaves its list as it was.
        myLoads = New cLoads
        '===================== Variables for Holding Loads + Results Sets + Combinations
        Dim NumberItems As Integer = 0
        ' For the joint displacement call this array receives point names, not frame names.
        Dim myFrames() As String = Nothing
        Dim LoadPat() As String = Nothing
        Dim MyType() As Integer = Nothing
        Dim CSys() As String = Nothing
        Dim Dir() As Integer = Nothing
        Dim RD1() As Double = Nothing
        Dim RD2() As Double = Nothing
        Dim FD1() As Double = Nothing
        Dim FD2() As Double = Nothing
        Dim Val1() As Double = Nothing
        Dim Val2() As Double = Nothing
        Dim LoadPatName() As String = Nothing

        Dim JtStep() As Integer = Nothing
        Dim U1() As Double = Nothing
        Dim U2() As Double = Nothing
        Dim U3() As Double = Nothing
        Dim R1() As Double = Nothing
        Dim R2() As Double = Nothing
        Dim R3() As Double = Nothing

        '==================== Frame Load Distributed
        If inUploadOption.FrameLoadDistributed Then
            ' This list is created before the call, so it exists even when reading fails; the
            ' other three lists are created only after a successful call.
            myLoads.FrameDistributedLoads = New List(Of cDistributedLoad)
            ' eItemType.Group with ALL asks for loads on every frame; only a return of 1 is read
            ' as failure.
            If SapModel.FrameObj.GetLoadDistributed("ALL", NumberItems, myFrames, LoadPat, MyType, CSys, Dir, RD1, RD2, FD1, FD2, Val1, Val2, eItemType.Group) <> 1 Then

                ' Each index is one load assignment. The returned coordinate system names in CSys
                ' are not passed to cDistributedLoad.
                For Ind As Integer = 0 To NumberItems - 1
                    Dim frameLoad As New cDistributedLoad(myFrames(Ind), LoadPat(Ind), MyType(Ind),
                                                          Dir(Ind), RD1(Ind), RD2(Ind), FD1(Ind), FD2(Ind), Val1(Ind), Val2(Ind))
                    myLoads.FrameDistributedLoads.Add(frameLoad)
                Next
            Else
                tMsg.AddMessage("Failed to extract frame distributed loads.", eMessageType.Warning)
            End If
        End If

        '==========================point load object
        If inUploadOption.FrameLoadPoint Then
            ' Reuses the arrays filled by the distributed call; the OAPI call resizes them for
            ' this result.
            If SapModel.FrameObj.GetLoadPoint("ALL", NumberItems, myFrames, LoadPat, MyType, CSys, Dir, RD1, FD1, Val1, eItemType.Group) <> 1 Then
                myLoads.FramePointLoads = New List(Of cPointLoad)
                For Ind As Integer = 0 To NumberItems - 1
                    Dim pointLoad As New cPointLoad(myFrames(Ind), LoadPat(Ind), MyType(Ind),
                                                          Dir(Ind), RD1(Ind), FD1(Ind), Val1(Ind))

                    myLoads.FramePointLoads.Add(pointLoad)
                Next
            Else
                tMsg.AddMessage("Failed to extract point loads.", eMessageType.Warning)
            End If
        End If

        If inUploadOption.FrameLoadTemp Then
            '============================Frame Temperature
            If SapModel.FrameObj.GetLoadTemperature("ALL", NumberItems, myFrames, LoadPat, MyType, Val1, LoadPatName, eItemType.Group) <> 1 Then
                ' Each record keeps the frame, pattern, type code, value and the pattern name that
                ' drives the temperature.
                myLoads.FrameTemperatureLoads = New List(Of cTemperatureLoad)
                For Ind As Integer = 0 To NumberItems - 1
                    Dim frameLoad As New cTemperatureLoad(myFrames(Ind), LoadPat(Ind), MyType(Ind),
                                                          Val1(Ind), LoadPatName(Ind))

                    myLoads.FrameTemperatureLoads.Add(frameLoad)
                Next
            Else
                tMsg.AddMessage("Failed to extract frame temperature loads.", eMessageType.Warning)
            End If
        End If

        '========================Joint Loads

        If inUploadOption.PointLoadDips Then
            ' Displacement loads are read per point object for the same ALL group.
            If SapModel.PointObj.GetLoadDispl("ALL", NumberItems, myFrames, LoadPat, JtStep, CSys, U1, U2, U3, R1, R2, R3, eItemType.Group) <> 1 Then
                myLoads.PointDispLoads = New List(Of cPointDisplacementLoad)

                For Ind As Integer = 0 To NumberItems - 1
                    ' JtStep and the six displacement components are stored per point and pattern;
                    ' CSys is not kept.
                    Dim jointDispLoad As New cPointDisplacementLoad(myFrames(Ind), LoadPat(Ind), JtStep(Ind), U1(Ind), U2(Ind), U3(Ind), R1(Ind), R2(Ind), R3(Ind))
                    myLoads.PointDispLoads.Add(jointDispLoad)
                Next

            Else
                tMsg.AddMessage("Failed to extract point displacement loads.", eMessageType.Warning)
            End If
        End If
        If inUploadOption.PointLoadForces Then

        End If

    End Sub
#End Region

#Region "Get Material"
    ''' <summary>
    ''' Builds myModal.Materials from every material whose isotropic properties, weight and mass,
    ''' and type can all be read. Any exception leaves the materials read so far and adds a warning.
    ''' </summary>
    Private Sub ExtractMaterial()
        Dim count As Integer = 0
        Dim name() As String = Nothing
        Dim E As Double = 0
        Dim U As Double = 0
        Dim A As Double = 0
        Dim G As Double = 0
        Dim W As Double = 0
        Dim M As Double = 0
        ' Only a starting value; GetTypeOAPI overwrites it for each material.
        Dim PropType As eMatType = eMatType.Steel
        Dim SymType As Integer = 0

        Dim myMats As cMaterial

        myModal.Materials = New List(Of cMaterial)

        Try
            If SapModel.PropMaterial.GetNameList(count, name) = 0 Then
                For i As Integer = 0 To count - 1
                    ' AndAlso stops at the first failed call, so a material is kept only when all
                    ' three return 0; others are skipped without a message.
                    If SapModel.PropMaterial.GetMPIsotropic(name(i), E, U, A, G) = 0 _
                        AndAlso SapModel.PropMaterial.GetWeightAndMass(name(i), W, M) = 0 _
                        AndAlso SapModel.PropMaterial.GetTypeOAPI(name(i), PropType, SymType) = 0 Then

                        ' The material type is stored as its enum name, e.g. Steel.
                        myMats = New cMaterial(name(i), PropType.ToString, E, U, A, G, W, M)
                        myModal.Materials.Add(myMats)
                    End If

                Next i
            End If
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            ' Material failures never stop geometry extraction.
            tMsg.AddMessage("Failed to extract material data.", eMessageType.Warning)
        End Try

    End Sub
#End Region

#Region "Get Loads"

    ''' <summary>
    ''' Returns an empty string for any frame name that is not a key in FrameStories.
    ''' </summary>
    Private Function GetStoryName(inFrameName As String) As String
        Dim StoryName As String = String.Empty
        If FrameStories.ContainsKey(inFrameName) Then
            StoryName = FrameStories(inFrameName)
        End If
        Return StoryName
    End Function

    ''' <summary>
    ''' Writes six JSON arrays for one load case: axial force, torsion, two shears and two moments,
    ''' one object per frame station and step. Results are streamed in chunks of 501 so memory stays
    ''' bounded on large models. Each file is then closed and compressed through cResultsIO. The
    ''' caller must have selected only this case for output, because FrameForce returns every
    ''' selected case.
    ''' </summary>
    Private Sub SaveFrameForces(ByVal InParam As cLaunchParam, inLoadCase As String, inSapModel As cSapModel, inLoadPatternType As eLoadPatternType)
        Dim AxialForce As List(Of cFrameResult) = New List(Of cFrameResult)
        Dim Torsion As List(Of cFrameResult) = New List(Of cFrameResult)

        Dim Shear2 As List(Of cFrameResult) = New List(Of cFrameResult)
        Dim Shear3 As List(Of cFrameResult) = New List(Of cFrameResult)

        Dim Moment2 As List(Of cFrameResult) = New List(Of cFrameResult)

        Dim Moment3 As List(Of cFrameResult) = New List(Of cFrameResult)

        ' ObjectElm asks FrameForce for results by frame object name, matching the names stored in
        ' myModal.Frames.
        Dim myItemTypeElm As eItemTypeElm = eItemTypeElm.ObjectElm
        Dim myCount As Integer = 0
        Dim myObj() As String = Nothing
        Dim myStation() As Double = Nothing
        Dim myElm() As String = Nothing
        Dim myElmStation() As Double = Nothing
        Dim myLoadCases() As String = Nothing
        Dim myStepType() As String = Nothing
        Dim myStepNumber() As Double = Nothing
        Dim myP() As Double = Nothing
        Dim myV2() As Double = Nothing
        Dim myV3() As Double = Nothing
        Dim myT() As Double = Nothing
        Dim myM2() As Double = Nothing
        Dim myM3() As Double = Nothing
        ' Written after every chunk as the separator to the next one; it becomes empty for the
        ' final result so the array does not end in a comma.
        Dim myStart As String = ","
        ' The file name is appended to the load case directory without adding a separator.
        Dim axialFile As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "AxialForces.txt"
        Dim torsionFile As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "Torsion.txt"
        Dim shear2File As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "Shear2.txt"
        Dim shear3File As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "Shear3.txt"
        Dim moment2File As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "Moment2.txt"
        Dim moment3File As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "Moment3.txt"



        ' Old files are deleted first because every write below appends.
        If System.IO.File.Exists(axialFile) Then
            System.IO.File.Delete(axialFile)
        End If
        If System.IO.File.Exists(torsionFile) Then
            System.IO.File.Delete(torsionFile)
        End If
        If System.IO.File.Exists(shear2File) Then
            System.IO.File.Delete(shear2File)
        End If
        If System.IO.File.Exists(shear3File) Then
            System.IO.File.Delete(shear3File)
        End If
        If System.IO.File.Exists(moment2File) Then
            System.IO.File.Delete(moment2File)
        End If
        If System.IO.File.Exists(moment3File) Then
            System.IO.File.Delete(moment3File)
        End If

        ' WriteAllText with append True starts each file with the opening bracket of one JSON
        ' array.
        My.Computer.FileSystem.WriteAllText(axialFile, "[", True)
        My.Computer.FileSystem.WriteAllText(torsionFile, "[", True)
        My.Computer.FileSystem.WriteAllText(shear2File, "[", True)
        My.Computer.FileSystem.WriteAllText(shear3File, "[", True)
        My.Computer.FileSystem.WriteAllText(moment2File, "[", True)
        My.Computer.FileSystem.WriteAllText(moment3File, "[", True)

        For count As Integer = 0 To myModal.Frames.Count - 1
            ' Fills the result arrays for one frame, one row per station and step; the return code
            ' is not checked, and myCount decides how many rows are read.
            inSapModel.Results.FrameForce(myModal.Frames(count).N, myItemTypeElm, myCount, myObj, myStation, myElm, myElmStation, myLoadCases, myStepType, myStepNumber, myP, myV2, myV3, myT, myM2, myM3)
            For cnt As Integer = 0 To myCount - 1
                Dim myName As String = myObj(cnt)
                Dim myStepNumberItem As Double = myStepNumber(cnt)
                Dim sType As String = myStepType(cnt)
                ' Stations and most force values are rounded to 3 decimals, so 2.34567 becomes
                ' 2.346. Torsion keeps myT unrounded.
                Dim mysta = Math.Round(myStation(cnt), 3)
                ' All six lists get one entry per row with the same station and step, so they
                ' always hold the same count.
                AxialForce.Add(New cFrameResult With {.FrameName = myName, .Value = Math.Round(myP(cnt), 3), .Station = mysta, .StepNum = myStepNumberItem, .StepType = sType})
                Torsion.Add(New cFrameResult With {.FrameName = myName, .Value = myT(cnt), .Station = mysta, .StepNum = myStepNumberItem, .StepType = sType})

                Shear2.Add(New cFrameResult With {.FrameName = myName, .Value = Math.Round(myV2(cnt), 3), .Station = mysta, .StepNum = myStepNumberItem, .StepType = sType})
                Shear3.Add(New cFrameResult With {.FrameName = myName, .Value = Math.Round(myV3(cnt), 3), .Station = mysta, .StepNum = myStepNumberItem, .StepType = sType})

                Moment2.Add(New cFrameResult With {.FrameName = myName, .Value = Math.Round(myM2(cnt), 3), .Station = mysta, .StepNum = myStepNumberItem, .StepType = sType})
                Moment3.Add(New cFrameResult With {.FrameName = myName, .Value = Math.Round(myM3(cnt), 3), .Station = mysta, .StepNum = myStepNumberItem, .StepType = sType})

                ' True only on the last row of the last frame, which switches the separator off
                ' for the final flush.
                If count + 1 = myModal.Frames.Count AndAlso cnt + 1 = myCount Then
                    myStart = ""
                End If

                ' Because the lists grow together, AxialForce's count stands for all six. A flush
                ' happens when 501 rows are buffered, or on the final row.
                If AxialForce.Count > 500 Or myStart = "" Then
                    ' Each delegate touches only its own list and file, so they can run at the
                    ' same time. Parallel.Invoke returns only when all six have finished, so the
                    ' loop never adds to a list that is being written.
                    Parallel.Invoke(
                    Sub()
                        ' ConvertToJson wraps the chunk in brackets; removing every [ and ] leaves
                        ' bare comma-separated objects that join with earlier chunks into one
                        ' array.
                        Dim jsonString As String = cCommon.ConvertToJson(AxialForce).Replace("[", "").Replace("]", "") & myStart
                        My.Computer.FileSystem.WriteAllText(axialFile, jsonString, True)
                        AxialForce.Clear()
                    End Sub,
                    Sub()
                        Dim jsonString As String = cCommon.ConvertToJson(Torsion).Replace("[", "").Replace("]", "") & myStart
                        My.Computer.FileSystem.WriteAllText(torsionFile, jsonString, True)
                        Torsion.Clear()
                    End Sub,
                    Sub()
                        Dim jsonString As String = cCommon.ConvertToJson(Shear2).Replace("[", "").Replace("]", "") & myStart
                        My.Computer.FileSystem.WriteAllText(shear2File, jsonString, True)
                        Shear2.Clear()
                    End Sub,
                     Sub()
                         Dim jsonString As String = cCommon.ConvertToJson(Shear3).Replace("[", "").Replace("]", "") & myStart
                         My.Computer.FileSystem.WriteAllText(shear3File, jsonString, True)
                         Shear3.Clear()
                     End Sub,
                      Sub()
                          Dim jsonString As String = cCommon.ConvertToJson(Moment2).Replace("[", "").Replace("]", "") & myStart
                          My.Computer.FileSystem.WriteAllText(moment2File, jsonString, True)
                          Moment2.Clear()
                      End Sub,
                      Sub()
                          Dim jsonString As String = cCommon.ConvertToJson(Moment3).Replace("[", "").Replace("]", "") & myStart
                          My.Computer.FileSystem.WriteAllText(moment3File, jsonString, True)
                          Moment3.Clear()
                      End Sub
                        )

                End If

                ' Pumps UI messages so the progress form's cancel button can be clicked during
                ' long result reads.
                System.Windows.Forms.Application.DoEvents()
                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException
                End If
            Next


            ' Checked again per frame so frames with no result rows can still be cancelled.
            System.Windows.Forms.Application.DoEvents()
            If xAppViewer.ProgressBar.Cancel Then
                Throw New cCancelProcessException
            End If
        Next

        ' cResultsIO.CloseJsonArray receives each file with any rows left in its list, and the
        ' file is then compressed. The six files are handled in parallel, one per delegate.
        Parallel.Invoke(
                        Sub()
                            cResultsIO.CloseJsonArray(axialFile, AxialForce)
                            cResultsIO.CompressFile(axialFile, True, "")
                        End Sub,
                    Sub()
                        cResultsIO.CloseJsonArray(torsionFile, Torsion)
                        cResultsIO.CompressFile(torsionFile, True, "")
                    End Sub,
                    Sub()
                        cResultsIO.CloseJsonArray(shear2File, Shear2)
                        cResultsIO.CompressFile(shear2File, True, "")
                    End Sub,
                     Sub()
                         cResultsIO.CloseJsonArray(shear3File, Shear3)
                         cResultsIO.CompressFile(shear3File, True, "")
                     End Sub,
                      Sub()
                          cResultsIO.CloseJsonArray(moment2File, Moment2)
                          cResultsIO.CompressFile(moment2File, True, "")
                      End Sub,
                      Sub()
                          cResultsIO.CloseJsonArray(moment3File, Moment3)
                          cResultsIO.CompressFile(moment3File, True, "")
                      End Sub
                        )

    End Sub

    ''' <summary>
    ''' Builds one cPropFrameXS from the section's type and dimensions. Each known shape fills
    ''' height, width, flange and web thickness as it has them, plus the material name. Variable
    ''' sections are only flagged. Unknown types are marked NotAvailable with a warning.
    ''' </summary>
    Private Function GetFrameSection(inSectionName As String, inFrameName As String) As cPropFrameXS
        Dim FileName As String = String.Empty
        Dim MatProp As String = String.Empty
        Dim T3 As Double = 0.0#
        Dim T2 As Double = 0.0#
        Dim TF As Double = 0.0#
        Dim TW As Double = 0.0#
        Dim Color As Integer = 0
        Dim Notes As String = String.Empty
        Dim GUID As String = String.Empty
        Dim T2b As Double = 0.0#
        Dim TFb As Double = 0.0#
        Dim Area As Double = 0.0#
        Dim As2 As Double = 0.0#
        Dim As3 As Double = 0.0#
        Dim Torsion As Double = 0.0#
        Dim I22 As Double = 0.0#
        Dim I33 As Double = 0.0#
        Dim S22 As Double = 0.0#
        Dim S33 As Double = 0.0#
        Dim Z22 As Double = 0.0#
        Dim Z33 As Double = 0.0#
        Dim R22 As Double = 0.0#
        Dim R33 As Double = 0.0#
        Dim Modifiers() As Double = Nothing
        Dim SecType As eFramePropType
        Dim frameSection As New cPropFrameXS

        ' Area, shear areas, torsion constant, inertias, moduli and radii are read into local
        ' variables only.
        SapModel.PropFrame.GetSectProps(inSectionName, Area, As2, As3, Torsion, I22, I33, S22, S33, Z22, Z33, R22, R33)

        SapModel.PropFrame.GetModifiers(inSectionName, Modifiers)


        ' The section type picks the branch; each branch except T builds a fresh instance.
        SapModel.PropFrame.GetTypeOAPI(inSectionName, SecType)
        Select Case SecType

            Case eFramePropType.Channel
                frameSection = New cPropFrameXS()
                ' T3 (depth) goes to H and T2 (width) to BF, the same mapping used by the I, tee,
                ' rectangle, angle and box branches.
                SapModel.PropFrame.GetChannel(inSectionName, FileName, MatProp, T3, T2, TF, TW, Color, Notes, GUID)
                frameSection.H = T3
                frameSection.BF = T2
                frameSection.TF = TF
                frameSection.TW = TW
                frameSection.ST = eSectionTypes.Channel
                frameSection.Mat = MatProp
            Case eFramePropType.I
                frameSection = New cPropFrameXS()
                SapModel.PropFrame.GetISection(inSectionName, FileName, MatProp, T3, T2, TF, TW, T2b, TFb, Color, Notes, GUID)
                frameSection.H = T3
                frameSection.BF = T2
                frameSection.TF = TF
                frameSection.TW = TW
                frameSection.ST = eSectionTypes.I
                frameSection.Mat = MatProp
            Case eFramePropType.T
                ' The tee reuses the instance made at declaration and fills it only when GetTee
                ' succeeds; otherwise only N is set below.
                If SapModel.PropFrame.GetTee(inSectionName, FileName, MatProp, T3, T2, TF, TW, Color, Notes, GUID) <> 1 Then
                    frameSection.H = T3
                    frameSection.BF = T2
                    frameSection.TF = TF
                    frameSection.TW = TW
                    frameSection.ST = eSectionTypes.T
                    frameSection.Mat = MatProp
                End If
            Case eFramePropType.Rectangular
                frameSection = New cPropFrameXS()
                SapModel.PropFrame.GetRectangle(inSectionName, FileName, MatProp, T3, T2, Color, Notes, GUID)
                frameSection.H = T3
                frameSection.BF = T2
                frameSection.ST = eSectionTypes.Rectangular
                frameSection.Mat = MatProp
            Case eFramePropType.Pipe
                frameSection = New cPropFrameXS()
                ' For a pipe, T3 is the outside diameter stored in H, and TW is the wall
                ' thickness.
                SapModel.PropFrame.GetPipe(inSectionName, FileName, MatProp, T3, TW, Color, Notes, GUID)
                frameSection.H = T3
                frameSection.TW = TW
                frameSection.ST = eSectionTypes.Pipe
                frameSection.Mat = MatProp
            Case eFramePropType.Circle
                frameSection = New cPropFrameXS()
                ' A circle has only its diameter, stored in H.
                SapModel.PropFrame.GetCircle(inSectionName, FileName, MatProp, T3, Color, Notes, GUID)
                frameSection.H = T3
                frameSection.ST = eSectionTypes.Circle
                frameSection.Mat = MatProp
            Case eFramePropType.Angle
                frameSection = New cPropFrameXS()
                SapModel.PropFrame.GetAngle(inSectionName, FileName, MatProp, T3, T2, TF, TW, Color, Notes, GUID)
                frameSection.H = T3
                frameSection.BF = T2
                frameSection.TF = TF
                frameSection.TW = TW
                frameSection.ST = eSectionTypes.Angle
                frameSection.Mat = MatProp
            Case eFramePropType.Box
                frameSection = New cPropFrameXS()
                SapModel.PropFrame.GetTube(inSectionName, FileName, MatProp, T3, T2, TF, TW, Color, Notes, GUID)
                frameSection.H = T3
                frameSection.BF = T2
                frameSection.TF = TF
                frameSection.TW = TW
                frameSection.ST = eSectionTypes.Box
                frameSection.Mat = MatProp
            ' A type value of 0 is handled like a variable section: no dimensions, ST set to
            ' Variable.
            Case CType(0, eFramePropType), eFramePropType.Variable
                frameSection = New cPropFrameXS()
                frameSection.ST = eSectionTypes.Variable
            Case Else
                frameSection = New cPropFrameXS()
                frameSection.ST = eSectionTypes.NotAvailable
                ' The warning text tells the user that such sections will be shown as rectangles.
                Dim msg As String = String.Format("Frame section of type {0} will appear as rectangular section.", SecType.ToString)
                tMsg.AddMessage(msg, eMessageType.Warning)
                xAppViewer.WriteLog(msg)
        End Select

        ' Every branch ends here, so N is always the lookup key that ExtractFrames searches
        ' FrameSections by.
        frameSection.N = inSectionName

        Return frameSection
    End Function

#End Region

#Region "Results Processing"

    ''' <summary>
    ''' Works in two passes over the selected load cases. The first pass saves the list of linear
    ''' static and modal cases. The second selects each case alone for output and writes its frame
    ''' forces and joint displacements. Per-case failures become warnings; cancellation and errors
    ''' outside those blocks are logged as fatal and rethrown.
    ''' </summary>
    Private Sub GetAnalysisResults(inThreadParam As Object)
        ' The Object parameter is converted to cLaunchParam; anything else would fail here.
        Dim InParam As cLaunchParam = inThreadParam
        Try
            Application.DoEvents()

            ' Without a model handle nothing is extracted, and only the completion line is logged.
            If Not SapModel Is Nothing Then

                _Logger.WriteLog(xMessages.StartResultExtraction, eLogType.Info, True, False)

                '======================== Reset Selected Result Cases
                SapModel.Results.Setup.DeselectAllCasesAndCombosForOutput()

                ' Only linear static and modal cases are kept; other types in the selection are
                ' dropped from the saved list.
                Dim myLoadCases As New List(Of cLoadCase)
                For cnt As Integer = 0 To xAppViewer.UploadOptions.SelectedLoadCases.Count - 1
                    Dim myLoadCaseName As String = xAppViewer.UploadOptions.SelectedLoadCases(cnt)
                    Dim myLoadCaseType As eLoadCaseType
                    Dim mySubType As Integer
                    Dim myLoadPatternType As eLoadPatternType = Nothing
                    Dim myDesignTypeOption As Integer = Nothing
                    Dim myAuto As Integer = Nothing
                    Dim myLoadCase As New cLoadCase

                    If SapModel.LoadCases.GetTypeOAPI_1(myLoadCaseName, myLoadCaseType, mySubType, myLoadPatternType, myDesignTypeOption, myAuto) = 0 AndAlso (myLoadCaseType = eLoadCaseType.LinearStatic Or myLoadCaseType = eLoadCaseType.Modal) Then
                        myLoadCase.Name = myLoadCaseName
                        myLoadCase.LoadCaseType = myLoadCaseType.ToString

                        myLoadCases.Add(myLoadCase)


                    End If
                Next
                ' The list is saved now so it exists even if a later result pass fails; it is
                ' saved again at the end with mode numbers added.
                Call BLogic.SaveLoadCases(InParam.UserId, InParam.ModelId, myLoadCases)

                For cnt As Integer = 0 To xAppViewer.UploadOptions.SelectedLoadCases.Count - 1
                    Dim myLoadCaseName As String = xAppViewer.UploadOptions.SelectedLoadCases(cnt)
                    Dim myLoadCaseType As eLoadCaseType
                    Dim mySubType As Integer = Nothing
                    Dim myDesignType As eLoadPatternType = Nothing
                    Dim myDesignTypeOption As Integer = Nothing
                    Dim myAuto As Integer = Nothing
                    Dim myLoadPatternType As eLoadPatternType

                    ' Names starting with "~" are skipped in the result pass.
                    If myLoadCaseName.StartsWith("~") Then Continue For


                    '======================= for each selected case get an analysis result
                    SapModel.Results.Setup.DeselectAllCasesAndCombosForOutput()

                    ' The type is read again because only names carry over from the first pass;
                    ' its return code is not tested.
                    SapModel.LoadCases.GetTypeOAPI_1(myLoadCaseName, myLoadCaseType, mySubType, myDesignType, myDesignTypeOption, myAuto)
                    ' The load type is looked up under the case's name and passed on as the
                    ' LoadType text of each result.
                    SapModel.LoadPatterns.GetLoadType(myLoadCaseName, myLoadPatternType)

                    ' Output is cleared and this single case selected, so every result call below
                    ' returns rows for this case only.
                    SapModel.Results.Setup.SetCaseSelectedForOutput(myLoadCaseName, True)

                    ' Any case type other than linear static or modal gets no result files.
                    If myLoadCaseType = eLoadCaseType.LinearStatic Or myLoadCaseType = eLoadCaseType.Modal Then

                        _Logger.WriteLog($"{xMessages.ExtractResultForLoadCase} {myLoadCaseName}...", eLogType.Info, True, False)

                        Try
                            ' Frame forces are skipped for modal cases.
                            If xAppViewer.UploadOptions.FrameForces AndAlso myLoadCaseType <> eLoadCaseType.Modal Then
                                SaveFrameForces(InParam, myLoadCaseName, SapModel, myLoadPatternType)
                            End If
                        Catch ex As Exception When Not TypeOf ex Is cCancelProcessException
                            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                            tMsg.AddMessage($"Failed to extract frame forces for load case {myLoadCaseName}.", eMessageType.Warning)
                            If TypeOf (ex) Is OutOfMemoryException Then
                                GC.Collect()
                            End If
                        End Try

                        If xAppViewer.UploadOptions.JointDisplacement Then
                            Try
                                If myLoadCaseType <> eLoadCaseType.Modal Then
                                    ' Linear static cases write one displacement file per case;
                                    ' modal cases write one file per mode.
                                    SaveJointDisplacement(InParam, myLoadCaseName, SapModel, myLoadPatternType)
                                Else
                                    '**************** Mode Shape
                                    Dim myLC As cLoadCase = myLoadCases.Find(Function(L) L.Name.Equals(myLoadCaseName))
                                    ' The cLoadCase comes from the first pass, so the mode numbers
                                    ' added to it are saved by the second SaveLoadCases.
                                    ' String.Equals here is case-sensitive, unlike the =
                                    ' comparisons in this file.
                                    SaveJointDisplacementForModal(InParam, myLC, SapModel, myLoadPatternType)
                                End If

                            Catch ex As Exception When Not TypeOf ex Is cCancelProcessException
                                xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                                tMsg.AddMessage($"Failed to extract joint displacements for load case {myLoadCaseName}.", eMessageType.Warning)
                                If TypeOf (ex) Is OutOfMemoryException Then
                                    GC.Collect()
                                End If
                            End Try
                        End If

                    End If

                Next
                ' Saves the same cLoadCase objects again, now holding the Modes lists filled by
                ' the modal passes.
                Call BLogic.SaveLoadCases(InParam.UserId, InParam.ModelId, myLoadCases)
            End If

            xAppViewer.Logger.WriteLog(xMessages.ResultExtractionCompleted, eLogType.Info, True, False)

        Catch ex As Exception
            ' Errors reaching here are logged as fatal with the message appended, then rethrown;
            ' StartDataExtraction turns them into a warning, or handles a cancel as a cancel.
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            xAppViewer.Logger.WriteLog(xMessages.FailedExtractingResults & "||" & ex.Message, eLogType.Fatal, True, False)
            Throw ex
        End Try

    End Sub

    '========================= Save the Joint Displacements
    Private Sub SaveJointDisplacement(ByVal InParam As cLaunchParam, inLoadCase As String, inSapModel As cSapModel, inLoadPatternType As eLoadPatternType)
        ' Writes all joint displacements of the selected case to one JSON array file, streamed in
        ' chunks of 501 like the frame force writer, and then compresses it. Rows with a step
        ' number above 12 are left out. The results are read through the class's SapModel field.
        Dim LoadCase(0) As String
        Dim StepType(0) As String
        Dim StepNum(0) As Double
        Dim Obj() As String = Nothing
        Dim Elm() As String = Nothing
        Dim U1() As Double = Nothing
        Dim U2() As Double = Nothing
        Dim U3() As Double = Nothing
        Dim R1() As Double = Nothing
        Dim R2() As Double = Nothing
        Dim R3() As Double = Nothing
        ' Rows whose step number is above 12 are dropped, so multi-step cases keep only their
        ' first steps.
        Dim MaxStep As Integer = 12
        ' GroupElm with the group ALL returns displacements for every joint.
        Dim ElementType As eItemTypeElm = eItemTypeElm.GroupElm
        Dim myStartCharacter As String = ","
        Dim myFile As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "JointDisplacement.txt"
        If File.Exists(myFile) Then
            File.Delete(myFile)
        End If

        ' Opens the array; the file was deleted first because every write appends.
        My.Computer.FileSystem.WriteAllText(myFile, "[", True)

        Dim NumberResults As Integer = 0

        Dim jointDispLoads As New List(Of cJointDisplacement)

        ' The third argument True asks for all modes, undoing a single-mode range that a modal
        ' pass may have set earlier.
        SapModel.Results.Setup.SetOptionModeShape(0, 0, True)

        ' Because only this case is selected for output, every returned row belongs to it.
        SapModel.Results.JointDispl("ALL", ElementType, NumberResults, Obj, Elm, LoadCase, StepType, StepNum, U1, U2, U3, R1, R2, R3)

        For ResultCount As Integer = 0 To NumberResults - 1

            ' Rows over the step limit are skipped entirely, including the cancel check.
            If StepNum(ResultCount) <= MaxStep Then


                ' Each displacement and rotation passes through cCommon.FormatValue with 5; the
                ' load type comes from the caller.
                Dim myRes As New cJointDisplacement With
                    {.Obj = Obj(ResultCount), .Elm = Elm(ResultCount), .LoadCase = LoadCase(ResultCount), .LoadType = inLoadPatternType.ToString, .StepType = StepType(ResultCount), .StepNum = StepNum(ResultCount), .U1 = cCommon.FormatValue(U1(ResultCount), 5),
                    .U2 = cCommon.FormatValue(U2(ResultCount), 5), .U3 = cCommon.FormatValue(U3(ResultCount), 5), .R1 = cCommon.FormatValue(R1(ResultCount), 5),
                    .R2 = cCommon.FormatValue(R2(ResultCount), 5), .R3 = cCommon.FormatValue(R3(ResultCount), 5)
                    }

                jointDispLoads.Add(myRes)


                ' The last row switches the separator off so the flush below closes the data
                ' without a trailing comma.
                If ResultCount + 1 = NumberResults Then
                    myStartCharacter = ""
                End If
                ' Flushes at 501 buffered rows or on the last row, the same scheme as
                ' SaveFrameForces.
                If jointDispLoads.Count > 500 Or myStartCharacter = "" Then


                    Dim jsonString As String = cCommon.ConvertToJson(jointDispLoads).Replace("[", "").Replace("]", "") & myStartCharacter
                    My.Computer.FileSystem.WriteAllText(myFile, jsonString, True)
                    jointDispLoads.Clear()

                End If

                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException
                End If

                System.Windows.Forms.Application.DoEvents()
            End If

        Next

        '======================= Update Again
        If jointDispLoads.Count > 0 Then
            ' Rows still buffered are written without a trailing separator, right before the
            ' closing bracket.
            Dim jsonString As String = cCommon.ConvertToJson(jointDispLoads).Replace("[", "").Replace("]", "")
            My.Computer.FileSystem.WriteAllText(myFile, jsonString, True)
            jointDispLoads.Clear()
        End If
        ' The closing bracket completes the array before compression.
        My.Computer.FileSystem.WriteAllText(myFile, "]", True)

        '=========================== Compress
        cResultsIO.CompressFile(myFile, True, ".txt")
    End Sub

    ''' <summary>
    ''' For a modal case, writes one displacement file per mode, up to 12, into a ModeShapes
    ''' subfolder, and records each written mode number on the cLoadCase. Values are scaled and
    ''' rounded, and each row carries its mode's period.
    ''' </summary>
    Private Sub SaveJointDisplacementForModal(ByVal InParam As cLaunchParam, inLoadCase As cLoadCase, inSapModel As cSapModel, inLoadPatternType As eLoadPatternType)
        Dim LoadCase(0) As String
        Dim StepType(0) As String
        Dim StepNum(0) As Double
        Dim Obj() As String = Nothing
        Dim Elm() As String = Nothing
        Dim U1() As Double = Nothing
        Dim U2() As Double = Nothing
        Dim U3() As Double = Nothing
        Dim R1() As Double = Nothing
        Dim R2() As Double = Nothing
        Dim R3() As Double = Nothing
        ' Step filter as in SaveJointDisplacement; it is applied to the rows returned for each
        ' single mode.
        Dim MaxStep As Integer = 12

        Dim ElementType As eItemTypeElm = eItemTypeElm.GroupElm

        '===================================== Get Modes
        Dim MaxNumbers As Integer = 12

        ' Modal periods are read once, then cut down to the rows of this case; Equals here is
        ' case-sensitive.
        Dim Modes As List(Of cModeShape) = GetNaturalPeriod()

        Modes = Modes.FindAll(Function(M) M.LoadCase.Equals(inLoadCase.Name))

        ' Limits the number of files, e.g. 20 modes give 12 files and 5 modes give 5.
        If Modes.Count < MaxNumbers Then
            MaxNumbers = Modes.Count
        End If
        ' Mode numbers start at 1, and Modes(cnt - 1) takes the period row at the same position,
        ' so the filtered period list must be in mode order.
        For cnt As Integer = 1 To MaxNumbers

            Dim myStartCharacter As String = ","

            ' Every mode file goes into a ModeShapes folder under the load case directory, which
            ' is created when missing.
            Dim myFile As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase.Name) & "ModeShapes\"

            If Not Directory.Exists(myFile) Then
                Directory.CreateDirectory(myFile)
            End If


            ' Files are named by mode number, e.g. mode 3 writes 3.txt.
            myFile = myFile & cnt.ToString & ".txt"

            If File.Exists(myFile) Then
                File.Delete(myFile)
            End If
            My.Computer.FileSystem.WriteAllText(myFile, "[", True)


            '=========================== Set Mode
            Dim NumberResults As Integer = 0

            Dim jointDispLoads As New List(Of cJointDisplacement)

            ' A range of cnt to cnt with all-modes off limits JointDispl to this one mode.
            SapModel.Results.Setup.SetOptionModeShape(cnt, cnt, False)
            SapModel.Results.JointDispl("ALL", ElementType, NumberResults, Obj, Elm, LoadCase, StepType, StepNum, U1, U2, U3, R1, R2, R3)

            Dim myMode As cModeShape = Modes(cnt - 1)

            For ResultCount As Integer = 0 To NumberResults - 1

                If StepNum(ResultCount) <= MaxStep Then


                    ' Displacements and rotations are scaled by 10^9 and rounded to one decimal,
                    ' e.g. 1.23456789E-07 becomes 123.5, so mode shape files hold scaled values,
                    ' not model units.
                    Dim myRes As New cJointDisplacement With
                    {.Obj = Obj(ResultCount), .Elm = Elm(ResultCount), .LoadCase = LoadCase(ResultCount), .LoadType = inLoadPatternType.ToString, .StepType = StepType(ResultCount), .StepNum = StepNum(ResultCount),
                    .U1 = Math.Round(U1(ResultCount) * Math.Pow(10, 9), 1), .U2 = Math.Round(U2(ResultCount) * Math.Pow(10, 9), 1), .U3 = Math.Round(U3(ResultCount) * Math.Pow(10, 9), 1), .R1 = Math.Round(R1(ResultCount) * Math.Pow(10, 9), 1),
                    .R2 = Math.Round(R2(ResultCount) * Math.Pow(10, 9), 1), .R3 = Math.Round(R3(ResultCount) * Math.Pow(10, 9), 1), .Period = myMode.Period
                    }

                    jointDispLoads.Add(myRes)


                    ' Same end-of-data rule as the static writer: the last row drops the
                    ' separator.
                    If ResultCount + 1 = NumberResults Then
                        myStartCharacter = ""
                    End If
                    If jointDispLoads.Count > 500 Or myStartCharacter = "" Then


                        Dim jsonString As String = cCommon.ConvertToJson(jointDispLoads).Replace("[", "").Replace("]", "") & myStartCharacter
                        My.Computer.FileSystem.WriteAllText(myFile, jsonString, True)
                        jointDispLoads.Clear()

                    End If

                    If xAppViewer.ProgressBar.Cancel Then
                        Throw New cCancelProcessException
                    End If

                    System.Windows.Forms.Application.DoEvents()
                End If

            Next

            '======================= Update Again
            If jointDispLoads.Count > 0 Then
                ' Leftover rows are written without a separator before the bracket closes the
                ' array.
                Dim jsonString As String = cCommon.ConvertToJson(jointDispLoads).Replace("[", "").Replace("]", "")
                My.Computer.FileSystem.WriteAllText(myFile, jsonString, True)
                jointDispLoads.Clear()
            End If
            My.Computer.FileSystem.WriteAllText(myFile, "]", True)

            '=========================== Compress
            cResultsIO.CompressFile(myFile, True, ".txt")

            ' The mode number is recorded only after its file was written and compressed.
            inLoadCase.Modes.Add(cnt.ToString)
        Next
    End Sub
    '======================================= Get Natural Period
    Private Function GetNaturalPeriod() As List(Of cModeShape)
        ' Returns one cModeShape per row of the modal period table, with case, step, period,
        ' frequencies and eigenvalue. A failed call gives an empty list.
        Dim NumberResults As Integer = -1
        Dim LoadCase() As String = Nothing
        Dim StepType() As String = Nothing
        Dim StepNum() As Double = Nothing
        Dim Period() As Double = Nothing
        Dim Frequency() As Double = Nothing
        Dim CircFreq() As Double = Nothing
        Dim EigenValue() As Double = Nothing
        Dim Result As New List(Of cModeShape)

        ' ModalPeriod returns rows for the cases currently selected for output.
        If SapModel.Results.ModalPeriod(NumberResults, LoadCase, StepType, StepNum, Period, Frequency, CircFreq, EigenValue) = 0 Then
            For i As Integer = 0 To NumberResults - 1
                Dim myP As New cModeShape(LoadCase(i), StepType(i), StepNum(i), Period(i), Frequency(i), CircFreq(i), EigenValue(i))
                Result.Add(myP)
            Next i
        End If
        Return Result

    End Function

    '================================ Get SAP Set Upload Setting
    Private Function GetUploadSetting() As Boolean
        ' Fills UploadOptions.AvailableLoadCases from the model's completed load cases, then shows
        ' the options dialog. The result is True only when the user presses OK.
        Dim NumberCases As Integer = Nothing
        Dim CaseNames() As String = Nothing
        Dim CaseStatus() As Integer = Nothing

        Dim LoadCaseType As eLoadCaseType = Nothing
        Dim SubType As Integer = Nothing
        Dim LoadType As eLoadPatternType = Nothing
        Dim DesignTypeOption As Integer = Nothing
        Dim Auto As Integer = Nothing

        ' A new list each call, so the dialog shows only cases from this model.
        xAppViewer.UploadOptions.AvailableLoadCases = New List(Of cLoadCaseDetail)
        ' A failed status call leaves the list empty, but the dialog is still shown.
        If SapModel.Analyze.GetCaseStatus(NumberCases, CaseNames, CaseStatus) <> 1 Then
            For cnt As Integer = 0 To NumberCases - 1
                '============== Just Show Complete
                If CaseStatus(cnt) = 4 Then
                    Dim myLoadCase As New cLoadCaseDetail()
                    myLoadCase.Name = CaseNames(cnt)
                    myLoadCase.RunStatus = True

                    '====================== Not a nonlinear static or mode shape
                    If Not myLoadCase.Name.StartsWith("~") AndAlso SapModel.LoadCases.GetTypeOAPI_1(myLoadCase.Name, LoadCaseType, SubType, LoadType, DesignTypeOption, Auto) = 0 AndAlso (LoadCaseType = eLoadCaseType.LinearStatic Or LoadCaseType = eLoadCaseType.Buckling Or LoadCaseType = eLoadCaseType.Modal) Then
                        ' Only linear static, buckling and modal cases are offered;
                        ' GetAnalysisResults writes files only for linear static and modal.
                        xAppViewer.UploadOptions.AvailableLoadCases.Add(myLoadCase)
                    End If
                End If
            Next
        End If

        ' The caller reads the selected options from xAppViewer.UploadOptions after this dialog
        ' closes.
        Dim frmUploadOptions As New fUploadOptions
        Try

            If frmUploadOptions.ShowDialog = DialogResult.OK Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' A failing dialog is logged as a warning and returns False, which StartDataExtraction
            ' reports as a user cancel.
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage(xMessages.OptionsError, eMessageType.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the thread started in StartDataExtraction's Finally block. SAP2000 is exited in
    ''' every mode except INTEGRATED, where it is left running.
    ''' </summary>
    Private Sub ThreadToCloseSAP()
        Try
            ' ApplicationExit(False) closes SAP2000 without saving, so the unit switch made during
            ' extraction is not written to the model file.
            If Not SAPObject Is Nothing AndAlso xAppViewer.ApplicationMode <> eAppMode.INTEGRATED Then
                ' close Sap2000
                SAPObject.ApplicationExit(False)
            End If
        Catch ex As Exception
            ' Errors while exiting are only logged, since no caller waits on this thread.
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
        Finally
            ' Both handles are cleared in every case, so this handler cannot be used for another
            ' run afterwards.
            SapModel = Nothing
            SAPObject = Nothing

        End Try
    End Sub
#End Region
End Class
