' Pulls a structural model out of an ETABS instance through the ETABSv1 API and hands its
' geometry, statistics and chosen analysis results to cResultsIO for storage. StartDataExtraction
' is the entry point. It starts or attaches to the application, switches units to kN-m-°C and gets
' the upload settings. It then runs ExtractETABSModel for geometry and GetAnalysisResults for
' per-case frame forces and joint displacements. Every step writes into the shared status log
' tMsg, and the log's FinalOutCome decides whether later steps run. Points must be extracted
' before area objects and frames before frame forces, and most loops poll the progress bar's
' Cancel flag to abort with cCancelProcessException.
Option Compare Text
Imports ETABSv1
Imports System.IO
''' <summary>
''' Holds the state of one extraction run. The accumulated model, point lookup, frame-to-story map
''' and status log are fields that the private steps fill in order and read from one another.
''' </summary>
Public Class ETABSHandler
    Implements IOAPIHandler
    ''' <summary>
    ''' Application object supplied by the caller. ThreadToCloseETABS sets it to Nothing when a run
    ''' ends.
    ''' </summary>
    Private ETABSObject As cOAPI
    ''' <summary>
    ''' Model handle taken from ETABSObject inside StartDataExtraction. Every extraction and result
    ''' method calls through it, so none of them may run before it is set.
    ''' </summary>
    Private SapModel As cSapModel
    ''' <summary>
    ''' Accumulator for grids, materials, stories, joints, frames, sections, area properties and
    ''' slabs, which ExtractETABSModel persists in one call.
    ''' </summary>
    Public myModal As cSAPModal
    ''' <summary>
    ''' Counts of stories, points, frames and area objects, filled as each extraction step runs and
    ''' saved separately from the geometry.
    ''' </summary>
    Public myModelStats As cModelInfo
    ''' <summary>
    ''' Filled only by ExtractLoads, which rebuilds it on every call.
    ''' </summary>
    Public myLoads As cLoads
    Public myResults As cResultsMain
    ''' <summary>
    ''' Lookup from point name to the extracted cPoint, used by ExtractAreaObjects to resolve slab
    ''' corners. Dictionary.Add throws on a repeated name.
    ''' </summary>
    Private myModelPoints As Dictionary(Of String, cPoint)
    Private myAutoMeshedPoints As New List(Of cPoint)
    ''' <summary>
    ''' Maps each frame name to the first story that listed it, as built by
    ''' PopulateStoryInfoForFrames and read by GetStoryName.
    ''' </summary>
    Private FrameStories As Dictionary(Of String, String)
    ''' <summary>
    ''' Last status code returned by the application start, model initialisation and file-open
    ''' calls. A value of 1 is treated as failure.
    ''' </summary>
    Private Status As Integer = 0
    Private BLogic As cResultsIO
    ''' <summary>
    ''' Status log created afresh by each StartDataExtraction call. Every helper appends messages to
    ''' it, and its FinalOutCome gates the next step.
    ''' </summary>
    Private tMsg As cStatusLog
    Private mWorker As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Only prepares empty containers. SapModel stays Nothing until StartDataExtraction connects,
    ''' so no extraction method can be called straight after construction.
    ''' </summary>
    Public Sub New(ByVal inETABSObject As cOAPI, ByVal inVersion As String)

        ETABSObject = inETABSObject
        SapModel = Nothing
        myModal = New cSAPModal
        myModal.Version = inVersion
        myModelStats = New cModelInfo
        myResults = New cResultsMain
        myModelPoints = New Dictionary(Of String, cPoint)
        FrameStories = New Dictionary(Of String, String)

        Status = 0
        BLogic = New cResultsIO
    End Sub
    ''' <summary>
    ''' Runs a whole extraction and returns the status log. Setup failures and a declined upload
    ''' dialog return the log early. Cancellation, lost connections and unexpected errors are
    ''' rethrown after logging. In every case the Finally block closes the progress form, restores
    ''' the model's units and starts ThreadToCloseETABS.
    ''' </summary>
    Public Function StartDataExtraction(ByVal inThreadParam As cLaunchParam) As cStatusLog Implements IOAPIHandler.StartDataExtraction
        Dim origUnit As eUnits
        ' Builds the model file path as folder, backslash, id and ".edb". For example, folder
        ' "models" and id "Tower" give "models\Tower.edb".
        Dim modelNamePath As String = inThreadParam.ModeldPath & "\" & inThreadParam.ModelId & ".edb"
        Dim apiHelper As New ETABSv1.Helper
        Dim rawModelData As String = String.Empty
        ' The log is keyed by the model path, so all messages from this run are reported against
        ' that file.
        tMsg = New cStatusLog(modelNamePath)
        Try


            ' In standalone mode the handler launches the application and opens the model itself.
            ' In any other mode the caller must already have attached ETABSObject to a running
            ' instance.
            If xAppViewer.ApplicationMode = eAppMode.STANDALONE Then

                xAppViewer.Logger.WriteLog("Launching ETABS...", eLogType.Info, True, True)
                ' A return of 1 aborts the run. Returning from inside the Try still runs the
                ' Finally block, which starts the closing thread, but SapModel is still Nothing
                ' there, so no unit restore is attempted.
                Status = ETABSObject.ApplicationStart()
                If (Status = 1) Then
                    xAppViewer.WriteLog(xMessages.FailedToStartETABS)
                    tMsg.AddMessage(xMessages.FailedToStartETABS, eMessageType.CricalError)
                    Return tMsg
                End If

                SapModel = ETABSObject.SapModel
                ' A new blank model must be initialised before OpenFile can load the existing file
                ' into it.
                Status = SapModel.InitializeNewModel(eUnits.kip_in_F)

                If (Status = 1) Then
                    xAppViewer.WriteLog(xMessages.FailedToInitializeModel)
                    tMsg.AddMessage(xMessages.FailedToInitializeModel, eMessageType.CricalError)
                    Return tMsg
                End If

                xAppViewer.Logger.WriteLog(xMessages.OpenModel, eLogType.Info, True, True)
                Status = SapModel.File.OpenFile(modelNamePath)
                If (Status = 1) Then
                    xAppViewer.WriteLog(xMessages.FailedToOpenModel)
                    tMsg.AddMessage(xMessages.FailedToOpenModel, eMessageType.CricalError)
                    Return tMsg
                End If

            Else

                ' Connected mode only checks that an application object was supplied. Any
                ' exception while checking becomes a critical connection error.
                Try
                    xAppViewer.Logger.WriteLog(String.Empty, eLogType.Info, True, False)

                    If ETABSObject Is Nothing Then
                        xAppViewer.WriteLog("Failed to connect to ETABS.")
                        tMsg.AddMessage("Failed to connect to ETABS.", eMessageType.CricalError)
                        Return tMsg
                    End If

                Catch ex As Exception
                    xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                    tMsg.AddMessage($"{xMessages.FailedToConnectETABS}. {ex.Message}", eMessageType.CricalError)
                    Return tMsg
                End Try

                SapModel = ETABSObject.SapModel
            End If


            ' Saves the user's unit setting so the Finally block can put it back. All coordinates,
            ' forces and displacements below are therefore read in kN, m and °C.
            origUnit = SapModel.GetPresentUnits
            SapModel.SetPresentUnits(eUnits.kN_m_C)

            xAppViewer.Logger.WriteLog(String.Empty, eLogType.Info, True, False)
            ' GetUploadSetting fills the available load cases and either auto-selects them or
            ' shows the options dialog. A False result is recorded as a user cancel and ends the
            ' run.
            If GetUploadSetting() Then

                xAppViewer.Logger.WriteLog(xMessages.StartingDataExtraction, eLogType.Info, True, False)
                ' Pumps pending window messages so the log line appears before the progress form
                ' opens.
                Application.DoEvents()
                xAppViewer.ProgressBar = New fProgressControl
                xAppViewer.ProgressBar.Show()

                ' ExtractETABSModel rethrows any exception. If control reaches the next check, the
                ' outcome of each step is known only from tMsg.
                ExtractETABSModel(inThreadParam)

                ' Results are extracted only when no critical error was logged during geometry
                ' extraction, that is, when the final outcome is OK or Warning.
                If tMsg.FinalOutCome.MsgType = eMessageType.OK Or tMsg.FinalOutCome.MsgType = eMessageType.Warning Then
                    If xAppViewer.UploadOptions.SelectedLoadCases.Count > 0 Then
                        xAppViewer.ProgressBar.Add(eGeometry.RESULTS)
                        ' From here on, the result paths built from ModelId use the upload model
                        ' name instead of the model file's id, so results sit beside the saved
                        ' geometry.
                        inThreadParam.ModelId = xAppViewer.UploadOptions.ModelName
                        Try
                            GetAnalysisResults(inThreadParam)
                            xAppViewer.ProgressBar.Remove(eGeometry.RESULTS, eMessageType.OK)
                        Catch ex As Exception When Not TypeOf ex Is cCancelProcessException
                            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                            tMsg.AddMessage(xMessages.ResultNotUploaded, eMessageType.Warning)
                            If TypeOf ex Is System.OutOfMemoryException Then
                                ' Forces a collection after running out of memory, so the preview
                                ' image save and cleanup that follow have memory to work with.
                                GC.Collect()
                            End If
                        End Try

                    End If

                End If

                ' Runs whether or not results were extracted, as long as the upload settings were
                ' accepted.
                xAppViewer.SaveImageFile(inThreadParam.UserId, xAppViewer.UploadOptions.ModelName, modelNamePath)

            Else
                ' A declined or failed options dialog ends the run as a user cancel, before any
                ' geometry is read.
                tMsg.AddMessage(xMessages.UserCanceled, eMessageType.UserActionCrical)
                Return tMsg
            End If

        Catch ex As cCancelProcessException
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage(xMessages.UserCanceled, eMessageType.CricalError)
            Throw ex
        Catch ex As System.Runtime.Remoting.RemotingException
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            Throw New System.Runtime.Remoting.RemotingException(xMessages.FailedToConnectETABS)
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage(xMessages.ErrorWhileProcessing, eMessageType.CricalError)
            ' The form is closed here as well as in Finally, and the null-conditional call keeps
            ' this from throwing when the form was never created.
            xAppViewer.ProgressBar?.Close()
            Throw ex
        Finally
            ' Always closes and releases the progress form, so a later run creates its own.
            If Not xAppViewer.ProgressBar Is Nothing Then
                xAppViewer.ProgressBar.Close()
                xAppViewer.ProgressBar = Nothing
            End If

            ' Units are restored only when a model handle was obtained. Early failures before that
            ' point leave the application's units untouched.
            If Not SapModel Is Nothing Then
                SapModel.SetPresentUnits(origUnit)
            End If

            ' Closing the application runs on its own thread, so this method returns without
            ' waiting. That thread then sets ETABSObject and SapModel to Nothing, so this instance
            ' needs a new application object before it can run again.
            Dim myT As New Threading.Thread(AddressOf ThreadToCloseETABS)
            myT.Start()
        End Try

        Return tMsg

    End Function

    ''' <summary>
    ''' Runs the geometry steps in a fixed order: grids, materials, stories, the frame-to-story map,
    ''' points, frames, then area objects. After each critical step it reads tMsg.FinalOutCome and
    ''' leaves without saving once a critical error appears. When every step gets through, it saves
    ''' the model and its statistics.
    ''' </summary>
    Private Sub ExtractETABSModel(ByVal InParam As cLaunchParam)

        Try

            Dim NumberNames As Integer = 0
            Dim stringName() As String = Nothing
            Dim OUtCome As eMessageType

            'extract model and geometry
            xAppViewer.Logger.WriteLog(xMessages.ExtractingGeometry, eLogType.Info, True, True)

            ' Grid extraction has its own Try, so any grid failure becomes a Warning and the
            ' remaining steps still run.
            Try
                Dim sGridSysType As String
                If xAppViewer.UploadOptions.Grids Then
                    xAppViewer.ProgressBar.Add(eGeometry.GRIDS)

                    ' A return of 0 means success. Each grid system name is then queried for its
                    ' type and read with the matching getter.
                    If SapModel.GridSys.GetNameList(NumberNames, stringName) = 0 Then
                        For i As Integer = 0 To NumberNames - 1
                            Dim sName As String = stringName(i)
                            sGridSysType = String.Empty
                            ' A system whose type can't be read is skipped rather than failing the
                            ' whole grid step.
                            If SapModel.GridSys.GetGridSysType(sName, sGridSysType) = 1 Then Continue For

                            ' Because of Option Compare Text, these string cases match regardless
                            ' of case. Grid system types other than these two add nothing.
                            Select Case sGridSysType
                                Case "Cylindrical"
                                    Dim myX, myY, myRz, myBubbleSize As Double
                                    myX = 0.0
                                    myY = 0.0
                                    myRz = 0.0
                                    myBubbleSize = 0.0

                                    Dim myStoryRangeIsDefault As Boolean = False
                                    Dim myYIsVisible As Boolean = False
                                    Dim myZIsVisible As Boolean = False
                                    Dim myTopStory As String = String.Empty
                                    Dim myBottomStory As String = String.Empty
                                    Dim myZBubble As Double = 0.0
                                    Dim myGridColor As Integer = 0
                                    Dim myNumRLines As Integer = 0
                                    ' The one-element arrays are placeholders that the API call
                                    ' replaces through its ByRef parameters. Their initial size
                                    ' does not limit the results.
                                    Dim myRGridIDs() As String = New String(0) {}
                                    Dim myRadii() As Double = New Double(0) {}
                                    Dim myRGridVisible() As Boolean = New Boolean(0) {}
                                    Dim myRLineBubble() As String = New String(0) {}
                                    Dim myNumTLines As Integer = 0
                                    Dim myCGridIDs() As String = New String(0) {}
                                    Dim myAngles() As Double = New Double(0) {}
                                    Dim myCGridVisible() As Boolean = New Boolean(0) {}
                                    Dim myCLineBubble() As String = New String(0) {}
                                    If SapModel.GridSys.GetGridSysCylindrical(stringName(i), myX, myY, myRz, myStoryRangeIsDefault, myTopStory, myBottomStory, myBubbleSize, myGridColor, myNumRLines, myRGridIDs, myRadii, myRGridVisible, myRLineBubble, myNumTLines, myCGridIDs, myAngles, myCGridVisible, myCLineBubble) = 0 Then
                                        Dim myXGridLines, myYGridLines As New List(Of cGridLine)
                                        ' Radial lines go into XGrd with the radius as their
                                        ' coordinate, and angular lines go into YGrd with the
                                        ' angle. The same cGridSystem shape therefore serves both
                                        ' grid kinds.
                                        For x As Integer = 0 To myNumRLines - 1
                                            myXGridLines.Add(New cGridLine(myRGridIDs(x), myRadii(x), myRGridVisible(x), myRLineBubble(x)))
                                        Next

                                        For x As Integer = 0 To myNumTLines - 1
                                            myYGridLines.Add(New cGridLine(myCGridIDs(x), myAngles(x), myCGridVisible(x), myCLineBubble(x)))
                                        Next

                                        ' Cylindrical systems never carry a general grid, and
                                        ' their story range and colour outputs are not kept.
                                        Dim mCGrid As New cGridSystem With {.Name = stringName(i), .X = myX, .Y = myY, .Rz = myRz, .Bs = myBubbleSize, .XGrd = myXGridLines, .YGrd = myYGridLines, .GridType = eGridSystemType.Cylindrical}
                                        myModal.GridSystems.Add(mCGrid)
                                    End If


                                Case "Cartesian"
                                    Dim myX, myY, myRz As Double
                                    myX = 0.0
                                    myY = 0.0
                                    myRz = 0.0
                                    Dim XDir As String = String.Empty
                                    Dim myNumXGridLines As Integer = 0
                                    Dim myNumYGridLines As Integer = 0
                                    Dim myXGridIDs() As String = New String(0) {}
                                    Dim myYGridIDs() As String = New String(0) {}
                                    Dim myXGridCords() As Double = New Double(0) {}
                                    Dim myYGridCords() As Double = New Double(0) {}
                                    Dim myXGridVisible() As Boolean = New Boolean(0) {}
                                    Dim myYGridVisible() As Boolean = New Boolean(0) {}
                                    Dim myXGridBubble() As String = New String(0) {}
                                    Dim myYGridBubble() As String = New String(0) {}
                                    Dim myStoryRangeIsDefault As Boolean = False
                                    Dim myTopStory As String = String.Empty
                                    Dim myBottomStory As String = String.Empty
                                    Dim myBubbleSize As Double = 0.0
                                    Dim myGridColor As Integer = 0
                                    Dim myNumGenLines As Integer = 0
                                    Dim myGenGridIDs() As String = New String(0) {}
                                    Dim myGenX1Cords() As Double = New Double(0) {}
                                    Dim myGenY1Cords() As Double = New Double(0) {}
                                    Dim myGenX2Cords() As Double = New Double(0) {}
                                    Dim myGenY2Cords() As Double = New Double(0) {}
                                    Dim myGenVisible() As Boolean = New Boolean(0) {}
                                    Dim myGenBubble() As String = New String(0) {}


                                    ' A non-zero return skips this system silently. Only the
                                    ' name-list failure produces a warning.
                                    If SapModel.GridSys.GetGridSysCartesian(stringName(i), myX, myY, myRz, myStoryRangeIsDefault, myTopStory, myBottomStory, myBubbleSize, myGridColor, myNumXGridLines, myXGridIDs, myXGridCords, myXGridVisible, myXGridBubble, myNumYGridLines, myYGridIDs, myYGridCords, myYGridVisible, myYGridBubble, myNumGenLines, myGenGridIDs, myGenX1Cords, myGenY1Cords, myGenX2Cords, myGenY2Cords, myGenVisible, myGenBubble) = 0 Then
                                        Dim myXGridLines, myYGridLines As New List(Of cGridLine)
                                        Dim myGGridSys As cGeneralGrid = Nothing
                                        For x As Integer = 0 To myNumXGridLines - 1
                                            myXGridLines.Add(New cGridLine(myXGridIDs(x), myXGridCords(x), myXGridVisible(x), myXGridBubble(x)))
                                        Next

                                        For x As Integer = 0 To myNumYGridLines - 1
                                            myYGridLines.Add(New cGridLine(myYGridIDs(x), myYGridCords(x), myYGridVisible(x), myYGridBubble(x)))
                                        Next

                                        ' General grid lines are packaged only when at least one
                                        ' exists, otherwise GeneralGrid stays Nothing. The
                                        ' constructor gets the IDs, both X lists, both Y lists,
                                        ' then the bubble list.
                                        If myNumGenLines > 0 Then
                                            myGGridSys = New cGeneralGrid(myGenGridIDs.ToList(), myGenX1Cords.ToList(), myGenX2Cords.ToList(), myGenY1Cords.ToList, myGenY2Cords.ToList, myGenBubble.ToList)
                                        End If

                                        Dim mCGrid As New cGridSystem With {.Name = stringName(i), .X = myX, .Y = myY, .Rz = myRz, .Bs = myBubbleSize, .XGrd = myXGridLines, .YGrd = myYGridLines, .GeneralGrid = myGGridSys, .GridType = eGridSystemType.Cartesian}
                                        myModal.GridSystems.Add(mCGrid)

                                    End If
                            End Select
                        Next
                    Else
                        ' Failing to list grid systems is only a Warning, because the grid data is
                        ' optional for the upload.
                        tMsg.AddMessage(xMessages.FailedToExtractGrid, eMessageType.Warning)
                    End If
                End If

            Catch ex As Exception
                xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                tMsg.AddMessage(xMessages.FailedToExtractGrid, eMessageType.Warning)

            End Try


            ' ExtractMaterial catches its own errors and logs at most a Warning, so it can't stop
            ' the chain.
            ExtractMaterial()
            xAppViewer.ProgressBar.Remove(eGeometry.GRIDS, eMessageType.OK)
            ' FinalOutCome reflects every message logged so far. A critical error from any earlier
            ' step ends extraction here, and neither the model nor its statistics get saved.
            OUtCome = tMsg.FinalOutCome.MsgType
            If OUtCome = eMessageType.CricalError Then
                Exit Sub
            Else
                xAppViewer.ProgressBar.Add(eGeometry.STORY)

                ' ExtractStories must succeed because PopulateStoryInfoForFrames loops over
                ' myModal.Stories.
                ExtractStories()
                xAppViewer.ProgressBar.Remove(eGeometry.STORY, eMessageType.OK)
                OUtCome = tMsg.FinalOutCome.MsgType
                If OUtCome = eMessageType.CricalError Then
                    Exit Sub

                Else
                    ' Needs the story list filled by the previous step. A failed story query logs
                    ' a critical error and stops the chain.
                    PopulateStoryInfoForFrames()
                    OUtCome = tMsg.FinalOutCome.MsgType
                    If OUtCome = eMessageType.CricalError Then
                        Exit Sub
                    Else
                        xAppViewer.ProgressBar.Add(eGeometry.Joints)

                        ' Points must be extracted before area objects, because slab corners are
                        ' resolved through myModelPoints.
                        ExtractPoints()
                        xAppViewer.ProgressBar.Remove(eGeometry.Joints, eMessageType.OK)
                        OUtCome = tMsg.FinalOutCome.MsgType
                        If OUtCome = eMessageType.CricalError Then
                            Exit Sub
                        Else
                            xAppViewer.ProgressBar.Add(eGeometry.FRAMES)

                            ' ExtractFrames logs a critical error, rather than throwing, when the
                            ' frame query fails.
                            ExtractFrames()
                            xAppViewer.ProgressBar.Remove(eGeometry.FRAMES, eMessageType.OK)
                            OUtCome = tMsg.FinalOutCome.MsgType
                            If OUtCome = eMessageType.CricalError Then
                                Exit Sub
                            End If


                        End If
                    End If


                    ' Area objects are reached only when stories, the frame map, points and frames
                    ' all finished without a critical error. Area extraction itself can only add
                    ' warnings or throw.
                    If xAppViewer.UploadOptions.AreaObjects Then
                        xAppViewer.ProgressBar.Add(eGeometry.AREAOBJECTS)
                        ExtractAreaObjects()
                        xAppViewer.ProgressBar.Remove(eGeometry.AREAOBJECTS, eMessageType.OK)
                    End If
                End If


            End If

            xAppViewer.Logger.WriteLog(xMessages.ModelExtractionComplete, eLogType.Info, True, True)
            xAppViewer.Logger.WriteLog(xMessages.SavingModelGeometry, eLogType.Info, True, False)
            ' The whole accumulated model is persisted under the chosen upload name, keyed by the
            ' user id.
            BLogic.SaveETABSModel(InParam.UserId, xAppViewer.UploadOptions.ModelName, myModal)

            myModelStats.Description = xAppViewer.UploadOptions.ModelDescription
            BLogic.SaveETABSModelStats(InParam.UserId, xAppViewer.UploadOptions.ModelName, myModelStats)

        Catch ex As cCancelProcessException
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            Throw ex
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Reads every story with one call that returns parallel arrays, so index i refers to the same
    ''' story in each array. A failed call is a critical error, because the later frame-to-story
    ''' mapping depends on it.
    ''' </summary>
    Private Sub ExtractStories()

        Dim NumberStories As Integer = 0
        Dim StoryNames() As String = Nothing
        Dim Elevations() As Double = Nothing
        Dim Heights() As Double = Nothing
        Dim IsMasterStory() As Boolean = Nothing
        Dim SimilarToStory() As String = Nothing
        Dim SpliceAbove() As Boolean = Nothing
        Dim SpliceHeight() As Double = Nothing

        xAppViewer.Logger.WriteLog(xMessages.ExtractingStories, eLogType.Info, True, True)

        If SapModel.Story.GetStories(NumberStories, StoryNames, Elevations, Heights, IsMasterStory, SimilarToStory, SpliceAbove, SpliceHeight) = 0 Then
            xAppViewer.Logger.WriteLog($"{xMessages.TotalStories}={NumberStories}", eLogType.Info, True, False)
            ' The story count reported by the API is stored even before the stories are copied.
            myModelStats.NoOfStories = NumberStories

            For i As Integer = 0 To NumberStories - 1
                myModal.Stories.Add(New cStoryInfo With {.StoryName = StoryNames(i), .StoryElevation = Elevations(i), .StoryHeight = Heights(i), .IsMasterStory = IsMasterStory(i), .SimilarToStory = SimilarToStory(i), .SpliceAbove = SpliceAbove(i), .SpliceHeight = SpliceHeight(i)})
            Next
        Else
            tMsg.AddMessage(xMessages.FailedToExtractStories, eMessageType.CricalError)
        End If

    End Sub


    ''' <summary>
    ''' Reads every point's global coordinates and restraint flags, adding each point to the model's
    ''' joint list, the name lookup and myAutoMeshedPoints. When any load case is selected for
    ''' results, the analysis-level point elements are read instead of point objects.
    ''' ExtractAreaObjects makes the same switch, so slab corner names match the keys stored here.
    ''' </summary>
    Private Sub ExtractPoints()

        Dim i As Integer
        Dim sName As String
        Dim oRestraint As Boolean()

        Dim NumberNames As Integer = 0
        Dim stringName() As String = Nothing

        xAppViewer.Logger.WriteLog(xMessages.ExtractingPoints, eLogType.Info, True, True)
        If xAppViewer.UploadOptions.SelectedLoadCases.Count > 0 Then
            ' The return value is not checked. NumberNames starts at 0, so a call that fills
            ' nothing gives an empty loop and zero points.
            SapModel.PointElm.GetNameList(NumberNames, stringName)
        Else
            SapModel.PointObj.GetNameList(NumberNames, stringName)
        End If

        xAppViewer.Logger.WriteLog($"{xMessages.TotalPoints}={NumberNames}", eLogType.Info, True, False)
        myModelStats.NoOfPoints = NumberNames


        For i = 0 To NumberNames - 1
            xAppViewer.Logger.WriteLog($"{i} out of {NumberNames} joints extracted.", eLogType.Info, True, False)
            ' Cleared before each query, so an array left by the previous point cannot be mistaken
            ' for this point's restraints.
            oRestraint = Nothing
            Dim PosX As Double = 0.0
            Dim PosY As Double = 0.0
            Dim PosZ As Double = 0.0
            sName = stringName(i)


            If xAppViewer.UploadOptions.SelectedLoadCases.Count > 0 Then
                ' Coordinates are taken in the "Global" coordinate system, in the metre units set
                ' by StartDataExtraction.
                SapModel.PointElm.GetCoordCartesian(sName, PosX, PosY, PosZ, "Global")
                SapModel.PointElm.GetRestraint(sName, oRestraint)
            Else
                SapModel.PointObj.GetCoordCartesian(sName, PosX, PosY, PosZ, "Global")
                SapModel.PointObj.GetRestraint(sName, oRestraint)
            End If


            Dim myPt As cPoint
            ' A point counts as restrained when any degree-of-freedom flag is True. For example,
            ' {True, True, True, False, False, False} is restrained. Restrained points get their
            ' coordinates passed through cCommon.FormatValue with 5 and keep the restraint array,
            ' while free points keep the raw coordinates.
            If Not oRestraint Is Nothing AndAlso oRestraint.ToList.Contains(True) Then
                myPt = New cPoint(sName, cCommon.FormatValue(PosX, 5), cCommon.FormatValue(PosY, 5), cCommon.FormatValue(PosZ, 5), oRestraint)
                myPt.Restraint = True
            Else
                myPt = New cPoint(sName, PosX, PosY, PosZ)
                myPt.Restraint = False
            End If

            myModal.Joints.Add(myPt)
            ' A repeated point name makes Add throw. The exception propagates out of
            ' ExtractETABSModel and ends the run as an unexpected error.
            myModelPoints.Add(sName, myPt)
            myAutoMeshedPoints.Add(myPt)

            ' Cancellation is polled once per point, so aborting takes effect between points.
            If xAppViewer.ProgressBar.Cancel Then
                Throw New cCancelProcessException
            End If


        Next


    End Sub

    ''' <summary>
    ''' Reads every frame with one GetAllFrames call in global coordinates. Each frame with a real
    ''' section becomes a cFrameObject whose section is stored as an index into
    ''' myModal.FrameSections. A failed query or unexpected error logs a critical error instead of
    ''' throwing, while cancellation is rethrown.
    ''' </summary>
    Private Sub ExtractFrames()


        Dim NumberNames As Integer = 0
        Dim stringName() As String = Nothing
        Dim Sect() As String = Nothing
        Dim StoryName() As String = Nothing
        Dim point1Name() As String = Nothing
        Dim point2Name() As String = Nothing
        Dim point1X() As Double = Nothing
        Dim point1Y() As Double = Nothing
        Dim point1Z() As Double = Nothing
        Dim point2X() As Double = Nothing
        Dim point2Y() As Double = Nothing
        Dim point2Z() As Double = Nothing
        Dim point1BearingAngle() As Double = Nothing
        Dim Point1OffsetX() As Double = Nothing
        Dim Point2OffsetX() As Double = Nothing
        Dim Point1OffsetY() As Double = Nothing
        Dim Point2OffsetY() As Double = Nothing
        Dim Point1OffsetZ() As Double = Nothing
        Dim Point2OffsetZ() As Double = Nothing
        Dim cardinalPoint() As Integer = Nothing
        Dim CSys As String = "Global"

        xAppViewer.Logger.WriteLog(xMessages.ExtractingFrames, eLogType.Info, True, True)

        Try

            ' Clearing first keeps a repeated call from duplicating frames in the model.
            myModal.Frames.Clear()

            If SapModel.FrameObj.GetAllFrames(NumberNames, stringName, Sect, StoryName, point1Name, point2Name, point1X, point1Y, point1Z, point2X, point2Y, point2Z, point1BearingAngle, Point1OffsetX, Point2OffsetX, Point1OffsetY, Point2OffsetY, Point1OffsetZ, Point2OffsetZ, cardinalPoint, CSys) = 0 Then
                ' The count includes frames that are skipped below for having no section.
                myModelStats.NoOfFrames = NumberNames


                For fi As Integer = 0 To NumberNames - 1
                    xAppViewer.Logger.WriteLog($"{fi} out of {NumberNames} frames extracted.", eLogType.Info, True, False)
                    Dim SAuto As String = String.Empty
                    Dim frmName As String = stringName(fi).Trim
                    Dim pt1 As New cPoint(point1Name(fi), point1X(fi), point1Y(fi), point1Z(fi))
                    Dim pt2 As New cPoint(point2Name(fi), point2X(fi), point2Y(fi), point2Z(fi))
                    ' Each array has four elements, indices 0 to 3. Only the first three receive
                    ' the I-end and J-end offsets, and index 3 stays 0.
                    Dim point1InsertionPoint(3), point2InsertionPoint(3) As Double

                    point1InsertionPoint(0) = Point1OffsetX(fi)
                    point1InsertionPoint(1) = Point1OffsetY(fi)
                    point1InsertionPoint(2) = Point1OffsetZ(fi)

                    point2InsertionPoint(0) = Point2OffsetX(fi)
                    point2InsertionPoint(1) = Point2OffsetY(fi)
                    point2InsertionPoint(2) = Point2OffsetZ(fi)

                    Dim prpIndex As Integer = 0


                    ' Frames whose section is "None" in any case, because of Option Compare Text,
                    ' or empty are skipped. They appear in the count but not in the frame list.
                    If Not (Sect(fi) = "None" Or String.IsNullOrEmpty(Sect(fi))) Then

                        ' Sections are deduplicated by name, and the lambda's = also compares
                        ' case-insensitively. Each distinct section is therefore read through
                        ' GetFrameSection only once.
                        Dim prp As cPropFrameXS = myModal.FrameSections.Find(Function(x) x.N = Sect(fi))
                        Dim frm As cFrameObject
                        If prp Is Nothing Then
                            ' A new section is appended, so its index is the last position. For
                            ' example, if FrameSections already holds two sections, the new one
                            ' gets index 2, and the frame stores "2".
                            Dim ft As cPropFrameXS = GetFrameSection(Sect(fi), frmName)
                            myModal.FrameSections.Add(ft)
                            prpIndex = myModal.FrameSections.Count - 1
                        Else
                            prpIndex = myModal.FrameSections.IndexOf(prp)
                        End If

                        ' The frame references its section by list position as text. Reordering or
                        ' removing FrameSections entries would break that link.
                        frm = New cFrameObject(frmName, prpIndex.ToString, pt1, pt2, point1BearingAngle(fi))
                        SapModel.FrameObj.GetSection(frmName, Sect(fi), SAuto)
                        frm.SetInsertionPoints(point1InsertionPoint, point2InsertionPoint, cardinalPoint(fi))
                        ' The story comes straight from GetAllFrames, not from the FrameStories
                        ' map.
                        frm.SN = StoryName(fi)
                        myModal.Frames.Add(frm)

                        ' Cancellation is checked only after frames that were actually added.
                        If xAppViewer.ProgressBar.Cancel Then
                            Throw New cCancelProcessException
                        End If
                    End If
                Next
            Else
                tMsg.AddMessage(xMessages.FailedExtractingFrames, eMessageType.CricalError)
            End If

        Catch ex As cCancelProcessException
            Throw ex
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage($"{xMessages.FailedExtractingFrames}. {ex.Message}", eMessageType.CricalError)
        End Try


    End Sub


    ''' <summary>
    ''' Extracts area properties with their thicknesses, then every area (slab) with its property
    ''' name, corner points and design orientation. Corner names are looked up in myModelPoints, so
    ''' ExtractPoints must have run first at the same object or element level. If the property name
    ''' list can't be read, slabs are skipped as well and only a Warning is logged.
    ''' </summary>
    Private Sub ExtractAreaObjects()


        Dim NumberNames As Integer = 0
        Dim stringName() As String = Nothing


        xAppViewer.Logger.WriteLog(xMessages.ExtractingAreaObject, eLogType.Info, True, True)

        ' Both PropAreas and Slabs are rebuilt, so a repeated call doesn't accumulate entries.
        myModal.PropAreas = New List(Of cPropArea)
        If SapModel.PropArea.GetNameList(NumberNames, stringName) = 0 Then
            Dim myDeckType As eDeckType
            Dim myShellType As eShellType
            Dim myMatProp As String = String.Empty
            Dim myThickness As Double
            Dim myColor As Integer
            Dim myNotes As String = String.Empty
            Dim myGUID As String = String.Empty
            Dim myWallpropType As eWallPropType
            Dim mySlabType As eSlabType
            Dim myModelingtype As Integer = 0

            ' Each property is tried as a deck, a wall and a slab. Every successful getter appends
            ' the same mAreaProp again and overwrites T, so a property that answers more than one
            ' getter appears more than once with the last thickness read.
            For ai As Integer = 0 To NumberNames - 1
                Dim mAreaProp As New cPropArea

                mAreaProp.N = stringName(ai)

                If SapModel.PropArea.GetDeck(stringName(ai), myDeckType, myShellType, myMatProp, myThickness, myColor, myNotes, myGUID) = eReturnStatus.SUCCESSFUL Then
                    mAreaProp.T = myThickness
                    myModal.PropAreas.Add(mAreaProp)
                End If

                If SapModel.PropArea.GetWall(stringName(ai), myWallpropType, myShellType, myMatProp, myThickness, myColor, myNotes, myGUID) = eReturnStatus.SUCCESSFUL Then
                    mAreaProp.T = myThickness
                    myModal.PropAreas.Add(mAreaProp)
                End If

                If SapModel.PropArea.GetSlab(stringName(ai), mySlabType, myShellType, myMatProp, myThickness, myColor, myNotes, myGUID) = eReturnStatus.SUCCESSFUL Then
                    mAreaProp.T = myThickness
                    myModal.PropAreas.Add(mAreaProp)
                End If

                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException
                End If

            Next

            myModal.Slabs = New List(Of cSlab)

            ' Uses the same element-or-object switch as ExtractPoints, so that the corner names
            ' returned below exist in myModelPoints.
            If xAppViewer.UploadOptions.SelectedLoadCases.Count > 0 Then
                SapModel.AreaElm.GetNameList(NumberNames, stringName)
            Else
                SapModel.AreaObj.GetNameList(NumberNames, stringName)
            End If
            myModelStats.NoOfAreaObjects = NumberNames
            xAppViewer.Logger.WriteLog($"{xMessages.TotalAreasObjects}={NumberNames}", eLogType.Info, True, False)

            xAppViewer.Logger.WriteLog(xMessages.ExtractingAreaObject, eLogType.Info, True, True)
            For ai As Integer = 0 To NumberNames - 1
                xAppViewer.Logger.WriteLog($"{ai} out of {NumberNames} shells extracted.", eLogType.Info, True, False)

                Dim NumberPnts As Integer = 0
                Dim PntsName() As String = Nothing
                Dim Propname As String = String.Empty
                Dim cardinalPoint() As Integer = Nothing
                Dim designOrientation As eAreaDesignOrientation = eAreaDesignOrientation.Null
                Dim mySlab As New cSlab
                mySlab.N = stringName(ai)
                If xAppViewer.UploadOptions.SelectedLoadCases.Count > 0 Then
                    ' Areas whose points can't be read are skipped. The property lookup's own
                    ' result is not checked, so Propname stays empty if that call fails.
                    If SapModel.AreaElm.GetPoints(stringName(ai), NumberPnts, PntsName) = eReturnStatus.SUCCESSFUL Then
                        SapModel.AreaElm.GetProperty(stringName(ai), Propname)
                        mySlab.PN = Propname
                        For l As Integer = 0 To NumberPnts - 1
                            ' Item throws KeyNotFoundException for a corner that ExtractPoints did
                            ' not record. That exception propagates and aborts the run.
                            Dim myPoint As cPoint = myModelPoints.Item(PntsName(l))
                            mySlab.PT.Add(myPoint)
                        Next
                        ' In both branches the design orientation is read through AreaObj, and its
                        ' enum name is stored as text in O.
                        SapModel.AreaObj.GetDesignOrientation(stringName(ai), designOrientation)
                        mySlab.O = designOrientation.ToString
                        myModal.Slabs.Add(mySlab)
                    End If
                Else
                    If SapModel.AreaObj.GetPoints(stringName(ai), NumberPnts, PntsName) = eReturnStatus.SUCCESSFUL Then
                        SapModel.AreaObj.GetProperty(stringName(ai), Propname)
                        mySlab.PN = Propname
                        For l As Integer = 0 To NumberPnts - 1
                            Dim myPoint As cPoint = myModelPoints.Item(PntsName(l))
                            mySlab.PT.Add(myPoint)
                        Next
                        SapModel.AreaObj.GetDesignOrientation(stringName(ai), designOrientation)
                        mySlab.O = designOrientation.ToString
                        myModal.Slabs.Add(mySlab)
                    End If
                End If
                ' Cancellation is polled once per area after the slab has been stored.
                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException
                End If
            Next
        Else
            tMsg.AddMessage(xMessages.FailedExtractingArea, eMessageType.Warning)
        End If


    End Sub

    ''' <summary>
    ''' Reads the frame distributed, frame point and frame temperature loads and the point
    ''' displacement loads of group "ALL", each only when its option flag is set. The same output
    ''' arrays are reused across the queries. A status other than 1 counts as success, and a failure
    ''' only logs a Warning.
    ''' </summary>
    Private Sub ExtractLoads(ByVal inUploadOption As cUploadOptions)

        myLoads = New cLoads

        Dim myNumberItems As Integer = 0
        Dim myItemName() As String = Nothing
        Dim myLoadPat() As String = Nothing
        Dim myLoadType() As Integer = Nothing
        Dim myCSys() As String = Nothing
        Dim myDir() As Integer = Nothing
        Dim myRD1() As Double = Nothing
        Dim myRD2() As Double = Nothing
        Dim myDist1() As Double = Nothing
        Dim myDist2() As Double = Nothing
        Dim myVal1() As Double = Nothing
        Dim myVal2() As Double = Nothing
        Dim myPatternName() As String = Nothing
        Dim myLCStep() As Integer = Nothing
        Dim myU1() As Double = Nothing
        Dim myU2() As Double = Nothing
        Dim myU3() As Double = Nothing
        Dim myR1() As Double = Nothing
        Dim myR2() As Double = Nothing
        Dim myR3() As Double = Nothing


        If inUploadOption.FrameLoadDistributed Then

            ' This list is created before the query, so it stays empty on failure. The point,
            ' temperature and displacement lists are created only after a successful query and
            ' stay Nothing otherwise.
            myLoads.FrameDistributedLoads = New List(Of cDistributedLoad)

            ' eItemType.Group with the name "ALL" asks for the loads on every object in that
            ' group.
            If SapModel.FrameObj.GetLoadDistributed("ALL", myNumberItems, myItemName, myLoadPat, myLoadType, myCSys, myDir, myRD1, myRD2, myDist1, myDist2, myVal1, myVal2, eItemType.Group) <> 1 Then

                For i As Integer = 0 To myNumberItems - 1
                    Dim loadData As New cDistributedLoad(myItemName(i), myLoadPat(i), myLoadType(i), myDir(i), myRD1(i), myRD2(i), myDist1(i), myDist2(i), myVal1(i), myVal2(i))
                    myLoads.FrameDistributedLoads.Add(loadData)
                Next

            Else

                tMsg.AddMessage("Failed to extract frame distributed loads.", eMessageType.Warning)

            End If
        End If

        If inUploadOption.FrameLoadPoint Then

            If SapModel.FrameObj.GetLoadPoint("ALL", myNumberItems, myItemName, myLoadPat, myLoadType, myCSys, myDir, myRD1, myDist1, myVal1, eItemType.Group) <> 1 Then

                myLoads.FramePointLoads = New List(Of cPointLoad)
                For i As Integer = 0 To myNumberItems - 1
                    Dim loadData As New cPointLoad(myItemName(i), myLoadPat(i), myLoadType(i), myDir(i), myRD1(i), myDist1(i), myVal1(i))
                    myLoads.FramePointLoads.Add(loadData)
                Next

            Else

                tMsg.AddMessage("Failed to extract point loads.", eMessageType.Warning)

            End If

        End If

        If inUploadOption.FrameLoadTemp Then
            ' myVal1 and myLoadType are reused from earlier queries. Each call replaces them
            ' through its ByRef parameters before the loop reads them.
            If SapModel.FrameObj.GetLoadTemperature("ALL", myNumberItems, myItemName, myLoadPat, myLoadType, myVal1, myPatternName, eItemType.Group) <> 1 Then

                myLoads.FrameTemperatureLoads = New List(Of cTemperatureLoad)
                For i As Integer = 0 To myNumberItems - 1
                    Dim loadData As New cTemperatureLoad(myItemName(i), myLoadPat(i), myLoadType(i), myVal1(i), myPatternName(i))
                    myLoads.FrameTemperatureLoads.Add(loadData)
                Next

            Else

                tMsg.AddMessage("Failed to extract frame temperature loads.", eMessageType.Warning)

            End If

        End If

        If inUploadOption.PointLoadDips Then

            ' Point displacement loads use the load-case step array instead of a load type, so
            ' they have their own constructor shape.
            If SapModel.PointObj.GetLoadDispl("ALL", myNumberItems, myItemName, myLoadPat, myLCStep, myCSys, myU1, myU2, myU3, myR1, myR2, myR3, eItemType.Group) <> 1 Then

                myLoads.PointDispLoads = New List(Of cPointDisplacementLoad)
                For i As Integer = 0 To myNumberItems - 1

                    Dim loadData As New cPointDisplacementLoad(myItemName(i), myLoadPat(i), myLCStep(i), myU1(i), myU2(i), myU3(i), myR1(i), myR2(i), myR3(i))
                    myLoads.PointDispLoads.Add(loadData)
                Next

            Else
                tMsg.AddMessage("Failed to extract point displacement loads.", eMessageType.Warning)
            End If

        End If

        If inUploadOption.PointLoadForces Then

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the material list from every material that answers three queries: isotropic
    ''' mechanical properties and weight/mass, both at temperature 0.0, and the material type.
    ''' Failing any of the three skips that material. An exception logs a Warning and keeps the
    ''' materials gathered up to that point.
    ''' </summary>
    Private Sub ExtractMaterial()

        Dim NumberNames As Integer = 0
        Dim myMatName() As String = Nothing
        Dim myE As Double = 0.0
        Dim myU As Double = 0.0
        Dim myA As Double = 0.0
        Dim myG As Double = 0.0
        Dim myW As Double = 0.0
        Dim myM As Double = 0.0
        Dim myMatType As eMatType = eMatType.Steel
        Dim mySymType As Integer = 0
        Dim myNotes As String = String.Empty
        Dim myGUID As String = String.Empty

        myModal.Materials = New List(Of cMaterial)

        Try
            If SapModel.PropMaterial.GetNameList(NumberNames, myMatName) = eReturnStatus.SUCCESSFUL Then
                For i As Integer = 0 To NumberNames - 1
                    ' Materials for which the isotropic query does not succeed, whatever the
                    ' reason, are left out of the upload entirely.
                    If Not SapModel.PropMaterial.GetMPIsotropic(myMatName(i), myE, myU, myA, myG, 0.0) = eReturnStatus.SUCCESSFUL Then Continue For
                    If Not SapModel.PropMaterial.GetWeightAndMass(myMatName(i), myW, myM, 0.0) = eReturnStatus.SUCCESSFUL Then Continue For
                    If Not SapModel.PropMaterial.GetTypeOAPI(myMatName(i), myMatType, mySymType) = eReturnStatus.SUCCESSFUL Then Continue For
                    ' The material type is stored as its enum name, so the saved model holds text
                    ' instead of the API's numeric value.
                    Dim mat As New cMaterial(myMatName(i), myMatType.ToString, myE, myU, myA, myG, myW, myM)

                    myModal.Materials.Add(mat)
                Next
            End If
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage("Failed to extract material data.", eMessageType.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the story first recorded for the frame, or an empty string when the frame is not in
    ''' the map.
    ''' </summary>
    Private Function GetStoryName(ByVal inFrameName As String) As String
        Dim outString As String = String.Empty
        If FrameStories.ContainsKey(inFrameName) Then
            outString = FrameStories.Item(inFrameName)
        End If

        Return outString

    End Function

    ''' <summary>
    ''' Asks the API which frames lie on each extracted story and records the first story found for
    ''' each frame name. A frame listed on several stories keeps its first story, and the clash is
    ''' only logged. Failing to list the frames of any story logs a critical error and stops at
    ''' once, leaving the map partly built.
    ''' </summary>
    Private Sub PopulateStoryInfoForFrames()

        Dim Index As Integer
        Dim NumberItems As Integer = 0
        Dim StoryName As String = String.Empty
        Dim FrameName() As String
        xAppViewer.Logger.WriteLog(xMessages.PopulatingStories, eLogType.Info, True, False)

        For Storycount As Integer = 0 To myModal.Stories.Count - 1

            NumberItems = 0
            ' Each story starts with a fresh one-element array, which the API call replaces with
            ' that story's frame names.
            ReDim FrameName(0)

            StoryName = myModal.Stories(Storycount).StoryName
            If SapModel.FrameObj.GetNameListOnStory(StoryName, NumberItems, FrameName) = 0 Then
                For Index = 0 To NumberItems - 1
                    ' Story order decides ownership. With stories L1 then L2 both listing frame
                    ' B5, B5 maps to L1 and the L2 listing is only logged.
                    If Not FrameStories.ContainsKey(FrameName(Index)) Then
                        FrameStories.Add(FrameName(Index), myModal.Stories(Storycount).StoryName)
                    Else
                        xAppViewer.Logger.WriteLog($"Frames {FrameName(Index)} exists in story {FrameStories.Item(FrameName(Index))} and story {myModal.Stories(Storycount).StoryName}.", eLogType.Info, True, False)
                    End If
                Next

            Else
                tMsg.AddMessage(xMessages.FailedExtractingStoryData, eMessageType.CricalError)
                Exit Sub

            End If


        Next

    End Sub

    ''' <summary>
    ''' Writes the joint displacements of the cases currently selected for output into
    ''' JointDisplacement.txt as one JSON array, built in batches and then compressed. Only steps
    ''' numbered 12 or lower are kept, and values go through cCommon.FormatValue with 5.
    ''' </summary>
    Private Sub SaveJointDisplacementOld(ByVal InParam As cLaunchParam, ByVal inLoadCase As String, ByVal inSapModel As cSapModel, ByVal inLoadPatternType As eLoadPatternType)
        Dim oObj(0) As String
        Dim oElm(0) As String
        Dim oLoadCase(0) As String
        Dim oStepType(0) As String
        Dim oStepNum(0) As Double
        Dim oU1(0) As Double
        Dim oU2(0) As Double
        Dim oU3(0) As Double
        Dim oR1(0) As Double
        Dim oR2(0) As Double
        Dim oR3(0) As Double

        Dim myMaxStepNum As Integer

        Dim NumberResults As Integer = 0
        Dim Obj() As String = Nothing
        Dim Elm() As String = Nothing
        Dim LoadCase() As String = Nothing
        Dim StepType() As String = Nothing
        Dim StepNum() As Double = Nothing
        Dim U1() As Double = Nothing
        Dim U2() As Double = Nothing
        Dim U3() As Double = Nothing
        Dim R1() As Double = Nothing
        Dim R2() As Double = Nothing
        Dim R3() As Double = Nothing
        ' Steps above this limit are dropped before any record is built.
        myMaxStepNum = 12
        Dim ieItemTypeObj As eItemTypeElm = eItemTypeElm.GroupElm
        Dim mAppEnder As String = ","
        Dim myResultFile As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "JointDisplacement.txt"


        ' The file is deleted first because every write below appends.
        If IO.File.Exists(myResultFile) Then
            IO.File.Delete(myResultFile)
        End If

        My.Computer.FileSystem.WriteAllText(myResultFile, "[", True)
        Dim pCount As Integer = 0
        Dim results2Save As List(Of cJointDisplacement) = New List(Of cJointDisplacement)
        ' The arguments (0, 0, True) ask for all modes, so a single-mode restriction left by a
        ' modal case does not filter this read.
        inSapModel.Results.Setup.SetOptionModeShape(0, 0, True)
        inSapModel.Results.JointDispl("ALL", ieItemTypeObj, NumberResults, Obj, Elm, LoadCase, StepType, StepNum, U1, U2, U3, R1, R2, R3)
        For i As Integer = 0 To NumberResults - 1

            If StepNum(i) <= myMaxStepNum Then

                Dim myDisplacement As New cJointDisplacement With {.Obj = Obj(i), .Elm = Elm(i), .LoadCase = LoadCase(i), .LoadType = inLoadPatternType.ToString, .StepType = StepType(i), .StepNum = StepNum(i),
                                                                    .U1 = cCommon.FormatValue(U1(i), 5), .U2 = cCommon.FormatValue(U2(i), 5), .U3 = cCommon.FormatValue(U3(i), 5), .R1 = cCommon.FormatValue(R1(i), 5), .R2 = cCommon.FormatValue(R2(i), 5), .R3 = cCommon.FormatValue(R3(i), 5)}


                results2Save.Add(myDisplacement)

                ' The last raw result clears the separator, which forces a final flush without a
                ' trailing comma.
                If i + 1 = NumberResults Then
                    mAppEnder = ""
                End If
                ' With this threshold a batch is flushed once it holds 501 records, and again for
                ' whatever remains at the last result.
                If results2Save.Count > 500 Or mAppEnder = "" Then
                    Dim mJson = cCommon.ConvertToJson(results2Save)
                    mJson = mJson.Replace("[", "").Replace("]", "") & mAppEnder
                    My.Computer.FileSystem.WriteAllText(myResultFile, mJson, True)
                    results2Save.Clear()
                End If

                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException
                End If

                Application.DoEvents()
            End If

        Next

        If results2Save.Count > 0 Then
            Dim mJson = cCommon.ConvertToJson(results2Save)
            mJson = mJson.Replace("[", "").Replace("]", "")
            My.Computer.FileSystem.WriteAllText(myResultFile, mJson, True)
            results2Save.Clear()
        End If

        My.Computer.FileSystem.WriteAllText(myResultFile, "]", True)
        cResultsIO.CompressFile(myResultFile, True, ".txt")
    End Sub

    ''' <summary>
    ''' Streams the joint displacements of the case selected for output into JointDisplacement.txt
    ''' as one JSON array. It writes "[", then flushes batches whose outer brackets are removed and
    ''' which end in a comma, then the final batch without one, then "]", and finally compresses the
    ''' file. Only steps numbered 12 or lower are kept, and each value passes through
    ''' cCommon.FormatValue with 5.
    ''' </summary>
    Private Sub SaveJointDisplacement(ByVal InParam As cLaunchParam, ByVal inLoadCase As String, ByVal inSapModel As cSapModel, ByVal inLoadPatternType As eLoadPatternType)
        Dim oObj(0) As String
        Dim oElm(0) As String
        Dim oLoadCase(0) As String
        Dim oStepType(0) As String
        Dim oStepNum(0) As Double
        Dim oU1(0) As Double
        Dim oU2(0) As Double
        Dim oU3(0) As Double
        Dim oR1(0) As Double
        Dim oR2(0) As Double
        Dim oR3(0) As Double

        Dim myMaxStepNum As Integer

        Dim NumberResults As Integer = 0
        Dim Obj() As String = Nothing
        Dim Elm() As String = Nothing
        Dim LoadCase() As String = Nothing
        Dim StepType() As String = Nothing
        Dim StepNum() As Double = Nothing
        Dim U1() As Double = Nothing
        Dim U2() As Double = Nothing
        Dim U3() As Double = Nothing
        Dim R1() As Double = Nothing
        Dim R2() As Double = Nothing
        Dim R3() As Double = Nothing
        myMaxStepNum = 12
        Dim ieItemTypeObj As eItemTypeElm = eItemTypeElm.GroupElm
        Dim mAppEnder As String = ","
        ' The folder comes from the user id, model id and case name, so each case gets its own
        ' JointDisplacement.txt.
        Dim myResultFile As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "JointDisplacement.txt"


        ' Deleting first is required because every write below appends. Leftover content from an
        ' earlier run would corrupt the array.
        If IO.File.Exists(myResultFile) Then
            IO.File.Delete(myResultFile)
        End If

        My.Computer.FileSystem.WriteAllText(myResultFile, "[", True)
        Dim pCount As Integer = 0
        Dim results2Save As List(Of cJointDisplacement) = New List(Of cJointDisplacement)
        ' (0, 0, True) selects all modes, undoing any single-mode restriction set by
        ' SaveJointDisplacementForModal for an earlier case.
        inSapModel.Results.Setup.SetOptionModeShape(0, 0, True)
        ' Reads displacements for every element in group "ALL", for whatever cases or combinations
        ' GetAnalysisResults selected for output.
        inSapModel.Results.JointDispl("ALL", ieItemTypeObj, NumberResults, Obj, Elm, LoadCase, StepType, StepNum, U1, U2, U3, R1, R2, R3)

        For i As Integer = 0 To NumberResults - 1

            ' Records for steps after 12 are skipped, which limits the output for multi-step
            ' cases.
            If StepNum(i) <= myMaxStepNum Then

                Dim myDisplacement As New cJointDisplacement With {.Obj = Obj(i), .Elm = Elm(i), .LoadCase = LoadCase(i), .LoadType = inLoadPatternType.ToString, .StepType = StepType(i), .StepNum = StepNum(i),
                                                                    .U1 = cCommon.FormatValue(U1(i), 5), .U2 = cCommon.FormatValue(U2(i), 5), .U3 = cCommon.FormatValue(U3(i), 5), .R1 = cCommon.FormatValue(R1(i), 5), .R2 = cCommon.FormatValue(R2(i), 5), .R3 = cCommon.FormatValue(R3(i), 5)}


                results2Save.Add(myDisplacement)

                ' Reaching the last raw result clears the separator, so the next flush ends the
                ' array content without a comma.
                If i + 1 = NumberResults Then
                    mAppEnder = ""
                End If
                ' Worked example: with 1,200 kept results, batches of 501 are written after the
                ' 501st and 1,002nd records with a trailing comma, and the last 198 are written
                ' without one, which gives "[" plus three comma-joined chunks and then "]".
                If results2Save.Count > 500 Or mAppEnder = "" Then
                    Dim mJson = cCommon.ConvertToJson(results2Save)
                    ' ConvertToJson produces an array. Its brackets are removed so that
                    ' consecutive batches join into one array with the "[" and "]" written
                    ' separately.
                    mJson = mJson.Replace("[", "").Replace("]", "") & mAppEnder
                    My.Computer.FileSystem.WriteAllText(myResultFile, mJson, True)
                    results2Save.Clear()
                End If

                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException
                End If

                ' Pumping messages keeps the progress form responsive and lets a Cancel click
                ' register before the next check.
                Application.DoEvents()
            End If
        Next

        ' Flushes records still buffered when the last raw result was filtered out by the step
        ' limit.
        If results2Save.Count > 0 Then
            Dim mJson = cCommon.ConvertToJson(results2Save)
            mJson = mJson.Replace("[", "").Replace("]", "")
            My.Computer.FileSystem.WriteAllText(myResultFile, mJson, True)
            results2Save.Clear()
        End If

        My.Computer.FileSystem.WriteAllText(myResultFile, "]", True)
        cResultsIO.CompressFile(myResultFile, True, ".txt")
    End Sub

    ''' <summary>
    ''' Writes one JSON file per mode of a modal case under ModeShapes, named by mode number, for at
    ''' most 12 modes or as many as the case has periods. Each pass limits output to a single mode,
    ''' reads joint displacements for group "ALL", scales and rounds them, tags them with that
    ''' mode's period, and records the mode number on inLoadCase.
    ''' </summary>
    Private Sub SaveJointDisplacementForModal(ByVal InParam As cLaunchParam, ByVal inLoadCase As cLoadCase, ByVal inSapModel As cSapModel, ByVal inLoadPatternType As eLoadPatternType)
        Dim oObj(0) As String
        Dim oElm(0) As String
        Dim oLoadCase(0) As String
        Dim oStepType(0) As String
        Dim oStepNum(0) As Double
        Dim oU1(0) As Double
        Dim oU2(0) As Double
        Dim oU3(0) As Double
        Dim oR1(0) As Double
        Dim oR2(0) As Double
        Dim oR3(0) As Double

        Dim myMaxStepNum As Integer

        Dim NumberResults As Integer = 0
        Dim Obj() As String = Nothing
        Dim Elm() As String = Nothing
        Dim LoadCase() As String = Nothing
        Dim StepType() As String = Nothing
        Dim StepNum() As Double = Nothing
        Dim U1() As Double = Nothing
        Dim U2() As Double = Nothing
        Dim U3() As Double = Nothing
        Dim R1() As Double = Nothing
        Dim R2() As Double = Nothing
        Dim R3() As Double = Nothing
        myMaxStepNum = 12
        Dim ieItemTypeObj As eItemTypeElm = eItemTypeElm.GroupElm
        Dim listOfLoadCases As List(Of String) = New List(Of String)


        ' GetNaturalPeriod returns every modal result row, and the filter keeps only rows for this
        ' case. String.Equals compares exactly, unlike the text-mode = operator.
        Dim mNaturalPeriod As List(Of cModeShape) = GetNaturalPeriod()

        mNaturalPeriod = mNaturalPeriod.FindAll(Function(M) M.LoadCase.Equals(inLoadCase.Name))

        ' Caps the number of mode files. A case with 20 periods yields files 1 to 12, and one with
        ' 7 yields files 1 to 7.
        Dim modeNum As Integer = 12
        If mNaturalPeriod.Count < modeNum Then
            modeNum = mNaturalPeriod.Count
        End If
        For x As Integer = 1 To modeNum
            Dim mAppEnder As String = ","
            ' All mode files for the case share one ModeShapes folder, which is created on first
            ' use.
            Dim myResultDir As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase.Name) & "ModeShapes\"
            If Not IO.Directory.Exists(myResultDir) Then
                IO.Directory.CreateDirectory(myResultDir)
            End If
            myResultDir = myResultDir & x.ToString & ".txt"
            If IO.File.Exists(myResultDir) Then
                IO.File.Delete(myResultDir)
            End If

            My.Computer.FileSystem.WriteAllText(myResultDir, "[", True)
            Dim pCount As Integer = 0
            ' Every output variable is reset before each mode, so the arrays from the previous
            ' mode cannot leak into this read.
            NumberResults = 0
            Obj = Nothing
            Elm = Nothing
            LoadCase = Nothing
            StepType = Nothing
            StepNum = Nothing
            U1 = Nothing
            U2 = Nothing
            U3 = Nothing
            R1 = Nothing
            R2 = Nothing
            R3 = Nothing
            myMaxStepNum = 12
            Dim results2Save As List(Of cJointDisplacement) = New List(Of cJointDisplacement)
            ' (x, x, False) restricts the results to mode x only, so the following read returns
            ' that mode's shape.
            inSapModel.Results.Setup.SetOptionModeShape(x, x, False)
            inSapModel.Results.JointDispl("ALL", ieItemTypeObj, NumberResults, Obj, Elm, LoadCase, StepType, StepNum, U1, U2, U3, R1, R2, R3)
            ' Takes the x-th period row for this case in the order ModalPeriod returned them, so
            ' mode numbering relies on that order.
            Dim mPeriod As cModeShape = mNaturalPeriod.Item(x - 1)
            For i As Integer = 0 To NumberResults - 1

                If StepNum(i) <= myMaxStepNum Then

                    ' Mode-shape values are scaled by 10^9 and rounded to one decimal. For
                    ' example, 1.23456789e-5 becomes 12345.6789 and is stored as 12345.7.
                    Dim myDisplacement As New cJointDisplacement With {.Obj = Obj(i), .Elm = Elm(i), .LoadCase = LoadCase(i), .LoadType = inLoadPatternType.ToString, .StepType = StepType(i), .StepNum = StepNum(i),
                                                                        .U1 = Math.Round(U1(i) * (Math.Pow(10, 9)), 1), .U2 = Math.Round(U2(i) * (Math.Pow(10, 9)), 1), .U3 = Math.Round(U3(i) * (Math.Pow(10, 9)), 1),
                                                                        .R1 = Math.Round(R1(i) * (Math.Pow(10, 9)), 1), .R2 = Math.Round(R2(i) * (Math.Pow(10, 9)), 1), .R3 = Math.Round(R3(i) * (Math.Pow(10, 9)), 1), .Period = mPeriod.Period}


                    results2Save.Add(myDisplacement)

                    If i + 1 = NumberResults Then
                        mAppEnder = ""
                    End If
                    If results2Save.Count > 500 Or mAppEnder = "" Then
                        Dim mJson = cCommon.ConvertToJson(results2Save)
                        mJson = mJson.Replace("[", "").Replace("]", "") & mAppEnder
                        My.Computer.FileSystem.WriteAllText(myResultDir, mJson, True)
                        results2Save.Clear()
                    End If

                    If xAppViewer.ProgressBar.Cancel Then
                        Throw New cCancelProcessException
                    End If

                    Application.DoEvents()
                End If
            Next

            If results2Save.Count > 0 Then
                Dim mJson = cCommon.ConvertToJson(results2Save)
                mJson = mJson.Replace("[", "").Replace("]", "")
                My.Computer.FileSystem.WriteAllText(myResultDir, mJson, True)
                results2Save.Clear()
            End If

            My.Computer.FileSystem.WriteAllText(myResultDir, "]", True)
            cResultsIO.CompressFile(myResultDir, True, ".txt")
            ' inLoadCase is the object kept in GetAnalysisResults' LoadCases list, so the modes
            ' recorded here are saved with it by SaveLoadCases.
            inLoadCase.Modes.Add(x.ToString)
        Next
    End Sub

    ''' <summary>
    ''' Reads FrameForce results frame by frame for the case selected for output and streams them
    ''' into six JSON-array files: axial, torsion, both shears and both moments. Station and all
    ''' values except torsion are rounded to three decimals. All six lists grow together, and once
    ''' they pass 500 records they are flushed in parallel, with the final items handed to
    ''' cResultsIO.CloseJsonArray before each file is compressed.
    ''' </summary>
    Private Sub SaveFrameForces(ByVal InParam As cLaunchParam, ByVal inLoadCase As String, ByVal inSapModel As cSapModel, ByVal inLoadPatternType As eLoadPatternType)
        Dim NumberResults As Integer = 0
        ' ObjectElm makes each FrameForce call return results for the named frame object at all of
        ' its output stations.
        Dim oItem As eItemTypeElm = eItemTypeElm.ObjectElm
        Dim Obj() As String = Nothing
        Dim ObjSta() As Double = Nothing
        Dim Elm() As String = Nothing
        Dim ElmSta() As Double = Nothing
        Dim oLoadCase() As String = Nothing
        Dim oStepType() As String = Nothing
        Dim oStepNum() As Double = Nothing
        Dim oP() As Double = Nothing
        Dim oV2() As Double = Nothing
        Dim oV3() As Double = Nothing
        Dim oT() As Double = Nothing
        Dim oM2() As Double = Nothing
        Dim oM3() As Double = Nothing


        Dim mAxialForce As List(Of cFrameResult) = New List(Of cFrameResult)
        Dim mTorsion As List(Of cFrameResult) = New List(Of cFrameResult)
        Dim mShear2 As List(Of cFrameResult) = New List(Of cFrameResult)
        Dim mShear3 As List(Of cFrameResult) = New List(Of cFrameResult)
        Dim mMoment2 As List(Of cFrameResult) = New List(Of cFrameResult)
        Dim mMoment3 As List(Of cFrameResult) = New List(Of cFrameResult)
        Dim mAppEnder As String = ","
        ' All six files sit in the case's result folder, so results of different cases do not
        ' overwrite one another.
        Dim mAxialForcePath As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "AxialForces.txt"
        Dim mTorsionPath As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "Torsion.txt"
        Dim mShear2Path As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "Shear2.txt"
        Dim mShear3Path As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "Shear3.txt"
        Dim mMoment2Path As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "Moment2.txt"
        Dim mMoment3Path As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "Moment3.txt"

        ' Stale files are deleted because every write below appends to the file.
        If IO.File.Exists(mAxialForcePath) Then
            IO.File.Delete(mAxialForcePath)
        End If
        If IO.File.Exists(mTorsionPath) Then
            IO.File.Delete(mTorsionPath)
        End If
        If IO.File.Exists(mShear2Path) Then
            IO.File.Delete(mShear2Path)
        End If
        If IO.File.Exists(mShear3Path) Then
            IO.File.Delete(mShear3Path)
        End If
        If IO.File.Exists(mMoment2Path) Then
            IO.File.Delete(mMoment2Path)
        End If
        If IO.File.Exists(mMoment3Path) Then
            IO.File.Delete(mMoment3Path)
        End If
        My.Computer.FileSystem.WriteAllText(mAxialForcePath, "[", True)
        My.Computer.FileSystem.WriteAllText(mTorsionPath, "[", True)
        My.Computer.FileSystem.WriteAllText(mShear2Path, "[", True)
        My.Computer.FileSystem.WriteAllText(mShear3Path, "[", True)
        My.Computer.FileSystem.WriteAllText(mMoment2Path, "[", True)
        My.Computer.FileSystem.WriteAllText(mMoment3Path, "[", True)
        ' Iterates myModal.Frames, so only frames kept by ExtractFrames, those with a real
        ' section, get force output.
        For frameIndex As Integer = 0 To myModal.Frames.Count - 1
            ' Each call replaces the output arrays through ByRef, so the inner loop sees only this
            ' frame's results.
            inSapModel.Results.FrameForce(myModal.Frames(frameIndex).N, oItem, NumberResults, Obj, ObjSta, Elm, ElmSta, oLoadCase, oStepType, oStepNum, oP, oV2, oV3, oT, oM2, oM3)

            For i As Integer = 0 To NumberResults - 1
                Dim mFrame As String = Obj(i)
                Dim mStep As Double = oStepNum(i)
                Dim mStepType As String = oStepType(i)
                ' mStation as distance from the I-end of the object
                Dim mStation As Double = Math.Round(ObjSta(i), 3)
                mAxialForce.Add(New cFrameResult With {.FrameName = mFrame, .Value = Math.Round(oP(i), 3), .Station = mStation, .StepNum = mStep, .StepType = mStepType})
                ' Torsion is stored unrounded, unlike the other five components.
                mTorsion.Add(New cFrameResult With {.FrameName = mFrame, .Value = oT(i), .Station = mStation, .StepNum = mStep, .StepType = mStepType})

                mShear2.Add(New cFrameResult With {.FrameName = mFrame, .Value = Math.Round(oV2(i), 3), .Station = mStation, .StepNum = mStep, .StepType = mStepType})
                mShear3.Add(New cFrameResult With {.FrameName = mFrame, .Value = Math.Round(oV3(i), 3), .Station = mStation, .StepNum = mStep, .StepType = mStepType})
                mMoment2.Add(New cFrameResult With {.FrameName = mFrame, .Value = Math.Round(oM2(i), 3), .Station = mStation, .StepNum = mStep, .StepType = mStepType})
                mMoment3.Add(New cFrameResult With {.FrameName = mFrame, .Value = Math.Round(oM3(i), 3), .Station = mStation, .StepNum = mStep, .StepType = mStepType})

                ' The separator is cleared only at the last result of the last frame, which makes
                ' that flush end without a comma.
                If frameIndex + 1 = myModal.Frames.Count AndAlso i + 1 = NumberResults Then
                    mAppEnder = ""
                End If

                ' All six lists gain one record per result, so the axial count stands for every
                ' list, and all six flush at the same moment.
                If mAxialForce.Count > 500 Or mAppEnder = "" Then

                    ' Parallel.Invoke blocks until all six writers finish. Each writer touches
                    ' only its own list and file and shares only the read-only separator, so their
                    ' writes cannot interleave.
                    Parallel.Invoke(Sub()
                                        Dim mVarJson = cCommon.ConvertToJson(mAxialForce)
                                        mVarJson = mVarJson.Replace("[", "").Replace("]", "") & mAppEnder
                                        My.Computer.FileSystem.WriteAllText(mAxialForcePath, mVarJson, True)
                                        mAxialForce.Clear()
                                    End Sub, Sub()
                                                 Dim mVarJson = cCommon.ConvertToJson(mTorsion)
                                                 mVarJson = mVarJson.Replace("[", "").Replace("]", "") & mAppEnder
                                                 My.Computer.FileSystem.WriteAllText(mTorsionPath, mVarJson, True)
                                                 mTorsion.Clear()
                                             End Sub, Sub()
                                                          Dim mVarJson = cCommon.ConvertToJson(mShear2)
                                                          mVarJson = mVarJson.Replace("[", "").Replace("]", "") & mAppEnder
                                                          My.Computer.FileSystem.WriteAllText(mShear2Path, mVarJson, True)
                                                          mShear2.Clear()
                                                      End Sub, Sub()
                                                                   Dim mVarJson = cCommon.ConvertToJson(mShear3)
                                                                   mVarJson = mVarJson.Replace("[", "").Replace("]", "") & mAppEnder
                                                                   My.Computer.FileSystem.WriteAllText(mShear3Path, mVarJson, True)
                                                                   mShear3.Clear()
                                                               End Sub, Sub()
                                                                            Dim mVarJson = cCommon.ConvertToJson(mMoment2)
                                                                            mVarJson = mVarJson.Replace("[", "").Replace("]", "") & mAppEnder
                                                                            My.Computer.FileSystem.WriteAllText(mMoment2Path, mVarJson, True)
                                                                            mMoment2.Clear()
                                                                        End Sub, Sub()
                                                                                     Dim mVarJson = cCommon.ConvertToJson(mMoment3)
                                                                                     mVarJson = mVarJson.Replace("[", "").Replace("]", "") & mAppEnder
                                                                                     My.Computer.FileSystem.WriteAllText(mMoment3Path, mVarJson, True)
                                                                                     mMoment3.Clear()
                                                                                 End Sub)
                End If

                Application.DoEvents()

                ' Cancellation is polled after every result and again after every frame.
                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException
                End If
            Next
            Application.DoEvents()

            If xAppViewer.ProgressBar.Cancel Then
                Throw New cCancelProcessException
            End If
        Next

        ' Closes the six arrays concurrently. Any records still buffered are passed to
        ' CloseJsonArray, and each file is compressed once it is closed.
        Parallel.Invoke(Sub()
                            cResultsIO.CloseJsonArray(mAxialForcePath, mAxialForce)
                            cResultsIO.CompressFile(mAxialForcePath, True, "")
                        End Sub, Sub()
                                     cResultsIO.CloseJsonArray(mTorsionPath, mTorsion)
                                     cResultsIO.CompressFile(mTorsionPath, True, "")
                                 End Sub, Sub()
                                              cResultsIO.CloseJsonArray(mShear2Path, mShear2)
                                              cResultsIO.CompressFile(mShear2Path, True, "")
                                          End Sub, Sub()
                                                       cResultsIO.CloseJsonArray(mShear3Path, mShear3)
                                                       cResultsIO.CompressFile(mShear3Path, True, "")
                                                   End Sub, Sub()
                                                                cResultsIO.CloseJsonArray(mMoment2Path, mMoment2)
                                                                cResultsIO.CompressFile(mMoment2Path, True, "")
                                                            End Sub, Sub()
                                                                         cResultsIO.CloseJsonArray(mMoment3Path, mMoment3)
                                                                         cResultsIO.CompressFile(mMoment3Path, True, "")
                                                                     End Sub)

    End Sub


    ''' <summary>
    ''' Reads the section's property type, then calls the matching getter and copies the dimensions
    ''' and material into a new cPropFrameXS. Variable sections keep only their type. Unknown types
    ''' are marked NotAvailable and logged as a Warning. The name is set on every path, because
    ''' ExtractFrames finds sections by that name.
    ''' </summary>
    Private Function GetFrameSection(ByVal inSectionName As String, ByVal inFrameName As String) As cPropFrameXS

        Dim oPropType As eFramePropType = eFramePropType.Variable
        Dim FileName As String = String.Empty
        Dim MatProp As String = String.Empty
        Dim T3 As Double = 0.0
        Dim T2 As Double = 0.0
        Dim Tf As Double = 0.0
        Dim Tw As Double = 0.0
        Dim myColor As Integer = 0
        Dim myNotes As String = String.Empty
        Dim myGUID As String = String.Empty
        Dim tempD As Double = 0.0
        Dim tempE As Double = 0.0
        Dim tempValueA As Double = 0.0
        Dim tempValueB As Double = 0.0
        Dim outFrameSection As cPropFrameXS = New cPropFrameXS

        SapModel.PropFrame.GetTypeOAPI(inSectionName, oPropType)
        'e.g in the format of (b x h) 0.8m x 1.2m
        ' T3 as height
        ' T2 as Width
        Select Case oPropType
            Case eFramePropType.Channel
                outFrameSection = New cPropFrameXS
                SapModel.PropFrame.GetChannel(inSectionName, FileName, MatProp, T3, T2, Tf, Tw, myColor, myNotes, myGUID)
                outFrameSection.H = T3
                outFrameSection.BF = T2
                outFrameSection.TF = Tf
                outFrameSection.TW = Tw
                outFrameSection.ST = eSectionTypes.Channel
                outFrameSection.Mat = MatProp
            Case eFramePropType.I
                outFrameSection = New cPropFrameXS
                SapModel.PropFrame.GetISection(inSectionName, FileName, MatProp, T3, T2, Tf, Tw, tempValueA, tempValueB, myColor, myNotes, myGUID)
                outFrameSection.H = T3
                outFrameSection.BF = T2
                outFrameSection.TF = Tf
                outFrameSection.TW = Tw
                outFrameSection.ST = eSectionTypes.I
                outFrameSection.Mat = MatProp

            Case eFramePropType.T
                ' Only a Tee getter status other than 1 fills the fields. On failure the section
                ' comes back with just its name and default values.
                If SapModel.PropFrame.GetTee(inSectionName, FileName, MatProp, T3, T2, Tf, Tw, myColor, myNotes, myGUID) <> 1 Then
                    outFrameSection.H = T3
                    outFrameSection.BF = T2
                    outFrameSection.TF = Tf
                    outFrameSection.TW = Tw
                    outFrameSection.ST = eSectionTypes.T
                    outFrameSection.Mat = MatProp
                End If

            Case eFramePropType.Rectangular
                outFrameSection = New cPropFrameXS
                SapModel.PropFrame.GetRectangle(inSectionName, FileName, MatProp, T3, T2, myColor, myNotes, myGUID)
                outFrameSection.H = T3
                outFrameSection.BF = T2
                outFrameSection.ST = eSectionTypes.Rectangular
                outFrameSection.Mat = MatProp
            Case eFramePropType.Pipe
                outFrameSection = New cPropFrameXS
                ' For pipes, T3 holds the outside diameter and Tw the wall thickness. No flange
                ' width is set.
                SapModel.PropFrame.GetPipe(inSectionName, FileName, MatProp, T3, Tw, myColor, myNotes, myGUID)
                outFrameSection.H = T3
                outFrameSection.TW = Tw
                outFrameSection.ST = eSectionTypes.Pipe
                outFrameSection.Mat = MatProp

            Case eFramePropType.Circle
                outFrameSection = New cPropFrameXS
                ' Circles have only a diameter, which is stored as H.
                SapModel.PropFrame.GetCircle(inSectionName, FileName, MatProp, T3, myColor, myNotes, myGUID)
                outFrameSection.H = T3
                outFrameSection.ST = eSectionTypes.Circle
                outFrameSection.Mat = MatProp
            Case eFramePropType.Angle
                outFrameSection = New cPropFrameXS
                SapModel.PropFrame.GetAngle(inSectionName, FileName, MatProp, T3, T2, Tf, Tw, myColor, myNotes, myGUID)
                outFrameSection.H = T3
                outFrameSection.BF = T2
                outFrameSection.TF = Tf
                outFrameSection.TW = Tw
                outFrameSection.ST = eSectionTypes.Angle
                outFrameSection.Mat = MatProp
            Case eFramePropType.Box
                outFrameSection = New cPropFrameXS
                SapModel.PropFrame.GetTube(inSectionName, FileName, MatProp, T3, T2, Tf, Tw, myColor, myNotes, myGUID)
                outFrameSection.H = T3
                outFrameSection.BF = T2
                outFrameSection.TF = Tf
                outFrameSection.TW = Tw
                outFrameSection.ST = eSectionTypes.Box
                outFrameSection.Mat = MatProp
            Case eFramePropType.ConcreteTee
                Dim isTTBeam As Boolean = False
                outFrameSection = New cPropFrameXS
                ' The two web values come back through tempValueA and tempValueB and are stored as
                ' TwF and TwT. The T-beam flag is read but not kept.
                SapModel.PropFrame.GetConcreteTee(inSectionName, FileName, MatProp, T3, T2, Tf, tempValueA, tempValueB, isTTBeam, myColor, myNotes, myGUID)
                outFrameSection.H = T3
                outFrameSection.BF = T2
                outFrameSection.TF = Tf
                outFrameSection.TwF = tempValueA
                outFrameSection.TwT = tempValueB
                outFrameSection.ST = eSectionTypes.ConcreteTee
                outFrameSection.Mat = MatProp
            Case eFramePropType.Concrete_L
                Dim mirrorAbout2, mirrorAbout3 As Boolean
                Dim TwC As Double = 0.0
                outFrameSection = New cPropFrameXS
                ' The L-section's web thicknesses are kept as TwC and TwT. The mirror flags are
                ' read but not kept.
                SapModel.PropFrame.GetConcreteL(inSectionName, FileName, MatProp, T3, T2, Tf, TwC, tempValueB, mirrorAbout2, mirrorAbout3, myColor, myNotes, myGUID)
                outFrameSection.H = T3
                outFrameSection.BF = T2
                outFrameSection.TF = Tf
                outFrameSection.TwC = TwC
                outFrameSection.TwT = tempValueB
                outFrameSection.ST = eSectionTypes.Concrete_L
                outFrameSection.Mat = MatProp
            Case eFramePropType.Variable
                outFrameSection = New cPropFrameXS
                outFrameSection.ST = eSectionTypes.Variable

            ' This warning is logged once per distinct section name, because ExtractFrames reuses
            ' sections it has already read.
            Case Else
                outFrameSection = New cPropFrameXS
                outFrameSection.ST = eSectionTypes.NotAvailable
                Dim mMsg As String = $"Frame section of type {oPropType.ToString} will appear as rectangular section."
                tMsg.AddMessage(mMsg, eMessageType.Warning)
                xAppViewer.WriteLog(mMsg)



        End Select
        ' Set after the Select Case, so every branch, including NotAvailable, returns a named
        ' section.
        outFrameSection.N = inSectionName

        Return outFrameSection
    End Function


    ''' <summary>
    ''' Works in two passes over the selected case names. The first collects the selected linear
    ''' static and modal cases into LoadCases. The second selects each case or combination for
    ''' output on its own and writes its frame forces and joint displacements. Failures in either
    ''' writer only log a Warning, while cancellation propagates. The collected list, including the
    ''' combinations and the modes recorded during the second pass, is saved at the end.
    ''' </summary>
    Private Sub GetAnalysisResults(ByVal inThreadParam As Object)

        ' The parameter is typed Object, but only a cLaunchParam is accepted. Any other type makes
        ' CType throw.
        Dim InParam As cLaunchParam = CType(inThreadParam, cLaunchParam)
        Try
            Application.DoEvents()
            If Not SapModel Is Nothing Then

                xAppViewer.Logger.WriteLog(xMessages.StartResultExtraction, eLogType.Info, True, False)

                Dim GroupName(0) As String
                Dim FrameName(0) As String
                Dim PointName(0) As String
                Dim DX(0) As Double
                Dim DY(0) As Double
                Dim DZ(0) As Double
                Dim MX(0) As Double
                Dim MY(0) As Double
                Dim MZ(0) As Double
                Dim sectionname(0) As Double
                Dim numberresults As Integer
                Dim obj(0) As String
                Dim objsta(0) As Double
                Dim elm(0) As String
                Dim elmsta(0) As Double
                Dim loadcase(0) As String
                Dim steptype(0) As String
                Dim stepnum(0) As Double
                Dim P(0) As Double
                Dim V2(0) As Double
                Dim V3(0) As Double
                Dim T(0) As Double
                Dim M2(0) As Double
                Dim M3(0) As Double
                Dim NumberResultTypes As Integer = 0
                Dim ObjectElm() As Integer = Nothing
                Dim ElementStation() As Double = Nothing
                Dim ResultTypeText() As String = Nothing
                Dim ItemType As eItemTypeElm
                Dim mAppEnder As String
                Dim ValueA As Double
                Dim ValueB As Double
                Dim ml As Integer
                ' Clears the output selection inherited from the open model before any case is
                ' chosen.
                SapModel.Results.Setup.DeselectAllCasesAndCombosForOutput()
                Dim LoadCases As List(Of cLoadCase) = New List(Of cLoadCase)
                For I = 0 To xAppViewer.UploadOptions.SelectedLoadCases.Count - 1
                    Dim lcType As eLoadCaseType
                    Dim Selectedloadcase As String = xAppViewer.UploadOptions.SelectedLoadCases(I)
                    Dim LCase As cLoadCase = New cLoadCase
                    Dim mloadPatType As eLoadPatternType = Nothing
                    Dim mySubType As Integer = 0
                    Dim myAuto As Integer
                    Dim myDesignTypeOption As Integer
                    ' Only names the API reports as linear static or modal cases enter LoadCases
                    ' here. Combinations are added in the second pass when they are flagged
                    ' LoadCombo.
                    If SapModel.LoadCases.GetTypeOAPI_1(Selectedloadcase, lcType, mySubType, mloadPatType, myDesignTypeOption, myAuto) = eReturnStatus.SUCCESSFUL AndAlso (lcType = eLoadCaseType.LinearStatic Or lcType = eLoadCaseType.Modal) Then
                        LCase.Name = Selectedloadcase
                        LCase.LoadCaseType = lcType.ToString()
                        LoadCases.Add(LCase)
                    End If
                Next
                For mo As Integer = 0 To xAppViewer.UploadOptions.SelectedLoadCases.Count - 1
                    Dim mcurrentLoad As String = xAppViewer.UploadOptions.SelectedLoadCases(mo)
                    ' first check if load case

                    Dim mLCaseType As eLoadCaseType
                    Dim mySubType As Integer = 0
                    Dim mLoadPattern As eLoadPatternType = Nothing
                    Dim myAuto As Integer = 0
                    Dim myDesignTypeOption As Integer = 0
                    Dim mAllCases() As String = xAppViewer.UploadOptions.SelectedLoadCases.ToArray

                    ' Names starting with "~" are skipped, matching GetUploadSetting, which never
                    ' offers them.
                    If Not mcurrentLoad.StartsWith("~") Then
                        ' change output options for each load case
                        SapModel.Results.Setup.DeselectAllCasesAndCombosForOutput()
                        SapModel.LoadCases.GetTypeOAPI_1(mcurrentLoad, mLCaseType, mySubType, mLoadPattern, myDesignTypeOption, myAuto)
                        ' Every selected name must appear in AvailableLoadCases. Otherwise Find
                        ' returns Nothing, the next property access throws, and the outer handler
                        ' logs and rethrows the error.
                        Dim mLoadCase As cLoadCaseDetail = xAppViewer.UploadOptions.AvailableLoadCases.Find(Function(LCase) LCase.Name.Equals(mcurrentLoad))
                        If Not mLoadCase.LoadCombo Then
                            ' For plain cases, the pattern type is read from the load pattern of
                            ' the same name. The writers use it only as a LoadType label on joint
                            ' records.
                            SapModel.LoadPatterns.GetLoadType(mcurrentLoad, mLoadPattern)
                            SapModel.Results.Setup.SetCaseSelectedForOutput(mcurrentLoad, True)
                        Else
                            ' A combination is selected as a combo rather than as a case, and is
                            ' recorded in LoadCases with the type text "combo".
                            SapModel.Results.Setup.SetComboSelectedForOutput(mcurrentLoad, True)
                            Dim comboLoadCase As cLoadCase = New cLoadCase
                            comboLoadCase.Name = mcurrentLoad
                            comboLoadCase.LoadCaseType = "combo"
                            LoadCases.Add(comboLoadCase)
                        End If

                        ' Only combinations, linear static cases and modal cases produce output.
                        ' Other case types fall through to the next name.
                        If mLoadCase.LoadCombo OrElse mLCaseType = eLoadCaseType.LinearStatic OrElse mLCaseType = eLoadCaseType.Modal Then

                            xAppViewer.Logger.WriteLog($"{xMessages.ExtractResultForLoadCase} {mcurrentLoad}...", eLogType.Info, True, False)

                            ' Frame forces are skipped for modal cases, which get only mode-shape
                            ' displacement files.
                            If xAppViewer.UploadOptions.FrameForces AndAlso mLCaseType <> eLoadCaseType.Modal Then

                                Try
                                    SaveFrameForces(InParam, mcurrentLoad, SapModel, mLoadPattern)
                                Catch ex As Exception When Not TypeOf ex Is cCancelProcessException
                                    xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                                    tMsg.AddMessage($"Failed to extract frame forces for load case {mcurrentLoad}.", eMessageType.Warning)

                                    If TypeOf ex Is OutOfMemoryException Then
                                        GC.Collect()
                                    End If
                                End Try
                            End If
                            If xAppViewer.UploadOptions.JointDisplacement Then
                                Try
                                    If mLCaseType = eLoadCaseType.Modal Then
                                        ' Finds the modal case object created in the first pass.
                                        ' SaveJointDisplacementForModal adds its mode numbers to
                                        ' that object, so they are included when the list is
                                        ' saved.
                                        Dim mModalLoadCase As cLoadCase = LoadCases.Find(Function(L) L.Name.Equals(mcurrentLoad))
                                        SaveJointDisplacementForModal(InParam, mModalLoadCase, SapModel, mLoadPattern)
                                    Else
                                        SaveJointDisplacement(InParam, mcurrentLoad, SapModel, mLoadPattern)
                                    End If
                                Catch ex As Exception When Not TypeOf ex Is cCancelProcessException
                                    xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                                    tMsg.AddMessage($"Failed to extract joint displacements for load case {mcurrentLoad}.", eMessageType.Warning)

                                    If TypeOf ex Is OutOfMemoryException Then
                                        GC.Collect()
                                    End If
                                End Try
                            End If

                        Else
                            Continue For
                        End If
                    End If
                Next

                ' Saved after all cases, so the combinations added and the modes recorded during
                ' the second pass are included.
                BLogic.SaveLoadCases(InParam.UserId, InParam.ModelId, LoadCases)

            End If


            xAppViewer.Logger.WriteLog(xMessages.ResultExtractionCompleted, eLogType.Info, True, False)

        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            xAppViewer.Logger.WriteLog($"{xMessages.FailedExtractingResults} {ex.Message}", eLogType.Fatal, True, False)
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Returns one cModeShape per modal-period row reported for the cases currently selected for
    ''' output. The list is empty when the query fails.
    ''' </summary>
    Private Function GetNaturalPeriod() As List(Of cModeShape)
        Dim NumberResults As Integer = -1
        Dim LoadCase() As String = Nothing
        Dim StepType() As String = Nothing
        Dim StepNum() As Double = Nothing
        Dim Period() As Double = Nothing
        Dim Frequency() As Double = Nothing
        Dim CircFreq() As Double = Nothing
        Dim EigenValue() As Double = Nothing
        Dim outList As List(Of cModeShape) = New List(Of cModeShape)
        If SapModel.Results.ModalPeriod(NumberResults, LoadCase, StepType, StepNum, Period, Frequency, CircFreq, EigenValue) = 0 Then
            For i As Integer = 0 To NumberResults - 1
                Dim mPer As New cModeShape(LoadCase(i), StepType(i), StepNum(i), Period(i), Frequency(i), CircFreq(i), EigenValue(i))
                outList.Add(mPer)
            Next
        End If

        Return outList

    End Function

    ''' <summary>
    ''' Builds AvailableLoadCases from the model's case status list, keeping only cases with status
    ''' code 4 whose names do not start with "~" and whose type is linear static or modal. In remote
    ''' mode it selects all of them and returns True without asking. Otherwise the options dialog
    ''' decides: OK returns True, while cancelling or an error in the dialog returns False.
    ''' </summary>
    Private Function GetUploadSetting() As Boolean

        Dim NumberCases As Integer
        Dim lcType As eLoadCaseType
        Dim mySubType As Integer
        Dim myAuto As Integer
        Dim myDesignTypeOption As Integer
        Dim Name() As String = Nothing
        Dim CaseStat() As Integer = Nothing
        Dim mloadPatType As eLoadPatternType = Nothing

        mySubType = 0
        myAuto = 0
        myDesignTypeOption = 0

        ' Replaced on every call, so the dialog and remote selection see only cases of the
        ' currently open model.
        xAppViewer.UploadOptions.AvailableLoadCases = New List(Of cLoadCaseDetail)
        If SapModel.Analyze.GetCaseStatus(NumberCases, Name, CaseStat) <> 1 Then

            For i As Integer = 0 To NumberCases - 1
                ' Only cases with status code 4 are listed, each marked RunStatus True. Cases with
                ' other status codes are never offered.
                If CaseStat(i) = 4 Then
                    Dim l As New cLoadCaseDetail
                    l.Name = Name(i)
                    l.RunStatus = True
                    If l.Name.StartsWith("~") Then
                        Continue For
                    End If
                    ' Case types other than linear static and modal are not offered, which matches
                    ' the filter GetAnalysisResults applies.
                    If SapModel.LoadCases.GetTypeOAPI_1(l.Name, lcType, mySubType, mloadPatType, myDesignTypeOption, myAuto) = 0 AndAlso (lcType = eLoadCaseType.LinearStatic Or lcType = eLoadCaseType.Modal) Then
                        xAppViewer.UploadOptions.AvailableLoadCases.Add(l)
                    End If
                End If
            Next
        End If


        ' Remote mode runs unattended. The model name is the file name without its extension, so
        ' "Tower.edb" becomes "Tower", and every available case is appended to SelectedLoadCases.
        If xAppViewer.ApplicationMode = eAppMode.REMOTE Then
            xAppViewer.UploadOptions.ModelName = IO.Path.GetFileNameWithoutExtension(xAppViewer.ModelNameAndPath)
            For t As Integer = 0 To xAppViewer.UploadOptions.AvailableLoadCases.Count - 1
                xAppViewer.UploadOptions.SelectedLoadCases.Add(xAppViewer.UploadOptions.AvailableLoadCases.Item(t).Name)
            Next
            Return True
        Else

            Dim uploadOptionsForm As New fUploadOptions
            Try

                ' Only an OK result continues the run. Any other dialog result is reported by
                ' StartDataExtraction as a user cancel.
                If uploadOptionsForm.ShowDialog = DialogResult.OK Then
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                ' A failure inside the dialog logs a Warning and returns False, which the caller
                ' also records as a user cancel.
                xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                tMsg.AddMessage(xMessages.OptionsError, eMessageType.Warning)
                Return False
            End Try


        End If

    End Function

    ''' <summary>
    ''' Runs on its own thread after each extraction. It exits the application without saving the
    ''' model, except in integrated mode, where the application stays open. It then always releases
    ''' both API references, so later calls on this instance have no model or application.
    ''' </summary>
    Private Sub ThreadToCloseETABS()
        Try
            If Not ETABSObject Is Nothing AndAlso xAppViewer.ApplicationMode <> eAppMode.INTEGRATED Then
                ETABSObject.ApplicationExit(False)
            End If

        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
        Finally
            SapModel = Nothing
            ETABSObject = Nothing
        End Try

    End Sub

End Class
