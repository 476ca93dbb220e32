' Drives one export run against ETABS 2016. It starts or attaches to ETABS through its API and
' reads grids, materials, stories, points, frames and area objects into the shared myModal and
' myModelStats objects, which cResultsIO then saves. After that it writes analysis results for the
' chosen load cases as chunked JSON files, one directory per load case. StartDataExtraction is the
' only public entry point: it calls GetUploadSetting, then ExtractETABSModel, then
' GetAnalysisResults, and hands ETABS shutdown to a separate thread. Each step adds to the tMsg
' status log, and its final outcome decides whether the next step runs. Option Compare Text makes
' every = and <> string comparison below case-insensitive, but not String.Equals or StartsWith.
Option Compare Text

Imports System.IO


''' <summary>
''' Each instance wraps the single ETABS object given to the constructor. ThreadToCloseETABS clears
''' both API references at the end of StartDataExtraction, so after one run the instance no longer
''' holds ETABS.
''' </summary>
Public Class ETABSHandlerV16
    Implements IOAPIHandler

    Private ETABSObject As ETABS2016.cOAPI
    ''' <summary>
    ''' Stays Nothing until StartDataExtraction reads it from ETABSObject. The Finally block there
    ''' tests it for Nothing to decide whether the units need restoring.
    ''' </summary>
    Private SapModel As ETABS2016.cSapModel
    ''' <summary>
    ''' Collects every extracted item in one object: grid systems, materials, stories, joints, frame
    ''' sections, frames, area properties and slabs. BLogic.SaveETABSModel saves it in a single call
    ''' once extraction finishes.
    ''' </summary>
    Public myModal As cSAPModal
    ''' <summary>
    ''' Holds the counts taken from the ETABS name lists (stories, points, frames, area objects)
    ''' plus the user's model description, and is saved separately from myModal.
    ''' </summary>
    Public myModelStats As cModelInfo
    Public myLoads As cLoads
    Public myResults As cResultsMain

    ''' <summary>
    ''' Maps each point name to the cPoint created for it in ExtractPoints. ExtractAreaObjects uses
    ''' it to resolve slab corner names, so a corner name missing from it makes the dictionary
    ''' indexer throw KeyNotFoundException. Dictionary.Add throws on a repeated name.
    ''' </summary>
    Private myModelPoints As Dictionary(Of String, cPoint)
    ''' <summary>
    ''' Receives the same cPoint instances that go into myModal.Joints and myModelPoints, not
    ''' copies.
    ''' </summary>
    Private myAutoMeshedPoints As List(Of cPoint) = New List(Of cPoint)
    ''' <summary>
    ''' Maps a frame name to the first story that listed it. PopulateStoryInfoForFrames fills it and
    ''' GetStoryName reads it.
    ''' </summary>
    Private FrameStories As Dictionary(Of String, String)
    ''' <summary>
    ''' Holds the return code of the last ETABS call made in StartDataExtraction, where a value of 1
    ''' is treated as failure.
    ''' </summary>
    Private Status As Integer = 0

    Private BLogic As cResultsIO
    ''' <summary>
    ''' Created anew at the start of each StartDataExtraction and returned by it. Every extraction
    ''' step appends messages, and FinalOutCome.MsgType is checked between steps to stop on a
    ''' critical error.
    ''' </summary>
    Private tMsg As cStatusLog

    Private mWorker As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Only sets up empty containers and stores the version on myModal. No ETABS call is made here;
    ''' the model handle is obtained later in StartDataExtraction.
    ''' </summary>
    Public Sub New(inETABSObject As ETABS2016.cOAPI, inVersion As String)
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
    ''' Runs the whole export and returns the status log. The order is: connect, switch units, ask
    ''' for upload options, extract geometry, extract results if any load cases were chosen, save
    ''' the model image. The Finally block always closes the progress bar, restores the original
    ''' units and closes ETABS on another thread. It runs on the early Return paths too, so a failed
    ''' start or a cancelled options dialog still triggers shutdown.
    ''' </summary>
    Public Function StartDataExtraction(inThreadParam As cLaunchParam) As cStatusLog Implements IOAPIHandler.StartDataExtraction
        Dim eUnit As ETABS2016.eUnits
        ' The model file is expected as ModeldPath, a backslash, ModelId and the .edb extension.
        ' For example, "Models" and "Tower1" give Models\Tower1.edb. This path is fixed here,
        ' before ModelId is overwritten further down.
        Dim mFileNameWithPath As String = (inThreadParam.ModeldPath & "\" & inThreadParam.ModelId & ".edb")
        tMsg = New cStatusLog(mFileNameWithPath)

        Try
            ' In STANDALONE mode this code launches ETABS itself, creates a blank model and then
            ' opens the file. In every other mode it uses the ETABS instance the caller already
            ' connected to.
            If xAppViewer.ApplicationMode = eAppMode.STANDALONE Then
                xAppViewer.Logger.WriteLog("Launching ETABS...", eLogType.Info, True, True)
                ' Only a return value of exactly 1 counts as a failed start. Any other value
                ' continues into the model calls.
                Status = ETABSObject.ApplicationStart
                If Status = 1 Then
                    xAppViewer.WriteLog(xMessages.FailedToStartETABS)
                    tMsg.AddMessage(xMessages.FailedToStartETABS, eMessageType.CricalError)
                    Return tMsg
                Else
                    SapModel = ETABSObject.SapModel
                    ' The blank model is set up in kip_in_F only so that OpenFile has a model to
                    ' replace. The units actually used for reading are set further down.
                    Status = SapModel.InitializeNewModel(ETABS2016.eUnits.kip_in_F)
                    If Status = 1 Then
                        xAppViewer.WriteLog(xMessages.FailedToInitializeModel)
                        tMsg.AddMessage(xMessages.FailedToInitializeModel, eMessageType.CricalError)
                        Return tMsg
                    Else
                        xAppViewer.Logger.WriteLog(xMessages.OpenModel, eLogType.Info, True, True)
                        ' A failed open returns a critical message immediately. The Finally block
                        ' still closes ETABS and restores units on the model that was just
                        ' initialized.
                        Status = SapModel.File.OpenFile(mFileNameWithPath)

                        If Status = 1 Then
                            xAppViewer.WriteLog(xMessages.FailedToOpenModel)
                            tMsg.AddMessage(xMessages.FailedToOpenModel, eMessageType.CricalError)
                            Return tMsg
                        End If
                    End If
                End If
            Else
                ' The null check sits in its own Try so that a failure while touching the
                ' connection is reported as a failed connection and not as a general processing
                ' error.
                Try
                    xAppViewer.Logger.WriteLog(String.Empty, eLogType.Info, True, False)
                    If (ETABSObject Is Nothing) Then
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

            ' The user's present units are saved first so that the Finally block can restore them.
            ' Every value read afterwards, whether coordinates, section sizes or results, comes
            ' out in kN, m and degrees C because of the following call.
            eUnit = SapModel.GetPresentUnits
            SapModel.SetPresentUnits(ETABS2016.eUnits.kN_m_C)

            xAppViewer.Logger.WriteLog(String.Empty, eLogType.Info, True, False)

            ' GetUploadSetting fills AvailableLoadCases and either shows the options dialog or, in
            ' REMOTE mode, selects everything. A False result ends the run with a UserCanceled
            ' message.
            If GetUploadSetting() Then
                xAppViewer.Logger.WriteLog(xMessages.StartingDataExtraction, eLogType.Info, True, False)
                ' Pumps pending window messages so the log line appears before the long extraction
                ' blocks the UI thread.
                Application.DoEvents()

                ' The progress bar is shared through xAppViewer. The extraction and result methods
                ' read its Cancel flag to abort with cCancelProcessException.
                xAppViewer.ProgressBar = New fProgressControl
                xAppViewer.ProgressBar.Show()

                ExtractETABSModel(inThreadParam)

                ' Results are extracted only if geometry extraction ended in OK or Warning. A
                ' critical error, such as failed stories or frames, skips them, but the image is
                ' still saved.
                If tMsg.FinalOutCome.MsgType = eMessageType.OK Or tMsg.FinalOutCome.MsgType = eMessageType.Warning Then
                    If xAppViewer.UploadOptions.SelectedLoadCases.Count > 0 Then
                        xAppViewer.ProgressBar.Add(eGeometry.RESULTS)
                        ' Replaces ModelId with the user-chosen model name. The Save* result
                        ' methods build their directories from InParam.ModelId, so results are
                        ' stored under the name the geometry was saved under, not the .edb file
                        ' name.
                        inThreadParam.ModelId = xAppViewer.UploadOptions.ModelName
                        Try
                            GetAnalysisResults(inThreadParam)
                            xAppViewer.ProgressBar.Remove(eGeometry.RESULTS, eMessageType.OK)
                        Catch ex As Exception When Not TypeOf ex Is cCancelProcessException
                            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                            tMsg.AddMessage(xMessages.ResultNotUploaded, eMessageType.Warning)
                            If TypeOf ex Is OutOfMemoryException Then
                                GC.Collect()
                            End If
                        End Try
                    End If
                End If

                xAppViewer.SaveImageFile(inThreadParam.UserID, xAppViewer.UploadOptions.ModelName, mFileNameWithPath)
            Else
                tMsg.AddMessage(xMessages.UserCanceled, eMessageType.UserActionCrical)
                Return tMsg
            End If
        Catch ex As cCancelProcessException
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage(xMessages.UserCanceled, eMessageType.CricalError)
            Throw ex
        Catch rE As System.Runtime.Remoting.RemotingException
            xAppViewer.HandleException(rE.Message, rE, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            Throw New System.Runtime.Remoting.RemotingException(xMessages.FailedToConnectETABS)
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage(xMessages.ErrorWhileProcessing, eMessageType.CricalError)
            xAppViewer.ProgressBar?.Close()
            Throw ex
        Finally
            ' Setting ProgressBar to Nothing here matters: the next run creates a fresh form, and
            ' the catch above uses ?. because the bar may not exist yet.
            If Not (xAppViewer.ProgressBar Is Nothing) Then
                xAppViewer.ProgressBar.Close()
                xAppViewer.ProgressBar = Nothing
            End If

            ' eUnit is only assigned once the model is reachable, so the Nothing test limits the
            ' restore to runs that got a model handle.
            If Not (SapModel Is Nothing) Then
                SapModel.SetPresentUnits(eUnit)
            End If

            ' ETABS is closed on a separate thread so that this method can return tMsg without
            ' waiting for ETABS to exit. That thread also clears SapModel and ETABSObject.
            Dim mCloseThread As New Threading.Thread(AddressOf ThreadToCloseETABS)
            mCloseThread.Start()
        End Try


        Return tMsg
    End Function

    ''' <summary>
    ''' Runs the geometry steps in a fixed order: grids (optional), materials, stories, the
    ''' frame-to-story map, points, frames, area objects (optional), then saves. Stories must come
    ''' before the story map, and points must come before area objects because slabs look up their
    ''' corners in myModelPoints. After each required step a critical message in tMsg ends the
    ''' method without saving.
    ''' </summary>
    Private Sub ExtractETABSModel(InParam As cLaunchParam)
        Try
            Dim mCount As Integer = 0
            Dim mArrNames() As String = Nothing

            xAppViewer.Logger.WriteLog(xMessages.ExtractingGeometry, eLogType.Info, True, True)

            ' Grid extraction has its own Try so that any grid error becomes a warning and
            ' extraction carries on with materials.
            Try
                'Extract Grid System
                If xAppViewer.UploadOptions.Grids Then
                    xAppViewer.ProgressBar.Add(eGeometry.GRIDS)
                    ' A nonzero return from GetNameList skips all grids with a warning. When it
                    ' succeeds, mCount bounds the loop over the returned names.
                    If SapModel.GridSys.GetNameList(mCount, mArrNames) = 0 Then
                        For mCtr As Integer = 0 To mCount - 1
                            Dim mGridName As String = mArrNames(mCtr)
                            Dim mType As String = String.Empty

                            ' The type comes back as a string. Because of Option Compare Text,
                            ' "Cylindrical" and "Cartesian" also match other letter cases. Any
                            ' other type matches no Case and that grid system is skipped without a
                            ' message.
                            If (SapModel.GridSys.GetGridSysType(mGridName, mType) <> 1) Then
                                Select Case mType
                                    Case "Cylindrical"
                                        Dim mXo As Double = 0.0
                                        Dim mYo As Double = 0.0
                                        Dim mRZ As Double = 0.0
                                        Dim mStoryRangeIsDefault As Boolean = False
                                        Dim mTopStory As String = String.Empty
                                        Dim mBottomStory As String = String.Empty
                                        Dim mBubbleSize As Double = 0.0
                                        Dim mGridColor As Integer = 0
                                        Dim mNumRLines As Integer = 0
                                        ' These one-element arrays are only starting values for
                                        ' the ByRef array outputs. The loops below read no further
                                        ' than the line counts the call returns.
                                        Dim mGridLineIDR() As String = New String(0) {}
                                        Dim mOrdinateR() As Double = New Double(0) {}
                                        Dim mVisibleR() As Boolean = New Boolean(0) {}
                                        Dim mBubbleLocR() As String = New String(0) {}
                                        Dim mNumTLines As Integer = 0
                                        Dim mGridLineIDT() As String = New String(0) {}
                                        Dim mOrdinateT() As Double = New Double(0) {}
                                        Dim mVisibleT() As Boolean = New Boolean(0) {}
                                        Dim mBubbleLocT() As String = New String(0) {}

                                        If (SapModel.GridSys.GetGridSysCylindrical(mArrNames(mCtr), mXo, mYo, mRZ, mStoryRangeIsDefault, mTopStory, mBottomStory, mBubbleSize, mGridColor, mNumRLines, mGridLineIDR, mOrdinateR, mVisibleR, mBubbleLocR, mNumTLines, mGridLineIDT, mOrdinateT, mVisibleT, mBubbleLocT) = 0) Then
                                            ' With Dim a, b As New, each variable gets its own new
                                            ' list, so the radial and circular lines are kept
                                            ' apart.
                                            Dim mRadialgrid, mCirculargrid As New List(Of cGridLine)

                                            For i As Integer = 0 To mNumRLines - 1
                                                mRadialgrid.Add(New cGridLine(mGridLineIDR(i), mOrdinateR(i), mVisibleR(i), mBubbleLocR(i)))
                                            Next

                                            For i As Integer = 0 To mNumTLines - 1
                                                mCirculargrid.Add(New cGridLine(mGridLineIDT(i), mOrdinateT(i), mVisibleT(i), mBubbleLocT(i)))
                                            Next

                                            ' Radial lines are stored in XGrd and circumferential
                                            ' lines in YGrd, mirroring the X and Y slots of a
                                            ' Cartesian system. GeneralGrid is left unset for
                                            ' cylindrical systems.
                                            myModal.GridSystems.Add(New cGridSystem With {.Name = mArrNames(mCtr), .X = mXo, .Y = mYo, .Rz = mRZ, .Bs = mBubbleSize, .XGrd = mRadialgrid, .YGrd = mCirculargrid, .GridType = eGridSystemType.Cylindrical})
                                        End If

                                    Case "Cartesian"
                                        Dim mXo As Double = 0.0
                                        Dim mYo As Double = 0.0
                                        Dim mRZ As Double = 0.0

                                        Dim mNumXLines As Integer = 0
                                        Dim mNumYLines As Integer = 0
                                        Dim mGridLineIDX() As String = New String(0) {}
                                        Dim mGridLineIDY() As String = New String(0) {}
                                        Dim mOrdinateX() As Double = New Double(0) {}
                                        Dim mOrdinateY() As Double = New Double(0) {}
                                        Dim mVisibleX() As Boolean = New Boolean(0) {}
                                        Dim mVisibleY() As Boolean = New Boolean(0) {}
                                        Dim mBubbleLocX() As String = New String(0) {}
                                        Dim mBubbleLocY() As String = New String(0) {}

                                        Dim mStoryRangeIsDefault As Boolean = False
                                        Dim mTopStory As String = String.Empty
                                        Dim mBottomStory As String = String.Empty
                                        Dim mBubbleSize As Double = 0.0
                                        Dim mGridColor As Integer = 0
                                        Dim mNumGenLines As Integer = 0
                                        Dim mGridLineIDGen() As String = New String(0) {}
                                        Dim mGenOrdX1() As Double = New Double(0) {}
                                        Dim mGenOrdY1() As Double = New Double(0) {}
                                        Dim mGenOrdX2() As Double = New Double(0) {}
                                        Dim mGenOrdY2() As Double = New Double(0) {}
                                        Dim mVisibleGen() As Boolean = New Boolean(0) {}
                                        Dim mBubbleLocGen() As String = New String(0) {}

                                        If (SapModel.GridSys.GetGridSysCartesian(mArrNames(mCtr), mXo, mYo, mRZ, mStoryRangeIsDefault, mTopStory, mBottomStory, mBubbleSize, mGridColor, mNumXLines, mGridLineIDX, mOrdinateX, mVisibleX, mBubbleLocX, mNumYLines, mGridLineIDY, mOrdinateY, mVisibleY, mBubbleLocY, mNumGenLines, mGridLineIDGen, mGenOrdX1, mGenOrdY1, mGenOrdX2, mGenOrdY2, mVisibleGen, mBubbleLocGen) = 0) Then
                                            Dim mXGridLines, mYGridLines As New List(Of cGridLine)
                                            Dim mGeneralgrid As cGeneralGrid = Nothing
                                            ' The Cartesian X lines go into mXGridLines (XGrd) and
                                            ' the Y lines into mYGridLines (YGrd).
                                            For i As Integer = 0 To mNumXLines - 1
                                                mXGridLines.Add(New cGridLine(mGridLineIDX(i), mOrdinateX(i), mVisibleX(i), mBubbleLocX(i)))
                                            Next

                                            For i As Integer = 0 To mNumYLines - 1
                                                mYGridLines.Add(New cGridLine(mGridLineIDY(i), mOrdinateY(i), mVisibleY(i), mBubbleLocY(i)))
                                            Next

                                            ' A cGeneralGrid is built only when general lines
                                            ' exist. Its constructor receives X1, X2, Y1, Y2 in
                                            ' that order, while the API call returns them as X1,
                                            ' Y1, X2, Y2.
                                            If (mNumGenLines > 0) Then
                                                mGeneralgrid = New cGeneralGrid(mGridLineIDGen.ToList, mGenOrdX1.ToList, mGenOrdX2.ToList, mGenOrdY1.ToList, mGenOrdY2.ToList, mBubbleLocGen.ToList)
                                            End If

                                            myModal.GridSystems.Add(New cGridSystem With {.Name = mArrNames(mCtr), .X = mXo, .Y = mYo, .Rz = mRZ, .Bs = mBubbleSize, .XGrd = mXGridLines, .YGrd = mYGridLines, .GeneralGrid = mGeneralgrid, .GridType = eGridSystemType.Cartesian})
                                        End If
                                End Select
                            End If
                        Next
                    Else
                        tMsg.AddMessage(xMessages.FailedToExtractGrid, eMessageType.Warning)
                    End If
                End If
            Catch ex As Exception
                xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                tMsg.AddMessage(xMessages.FailedToExtractGrid, eMessageType.Warning)
            End Try

            ' Materials are read whether or not grids were chosen. ExtractMaterial turns its own
            ' failures into a warning, so it never stops the run.
            ExtractMaterial()

            ' The GRIDS entry is removed even when the grid option was off and it was never added.
            xAppViewer.ProgressBar.Remove(eGeometry.GRIDS, eMessageType.OK)
            ' Only CricalError stops extraction. Warnings from grids or materials let it continue.
            Select Case tMsg.FinalOutCome.MsgType
                Case eMessageType.CricalError
                    Exit Sub
            End Select

            'Extract stories
            xAppViewer.ProgressBar.Add(eGeometry.STORY)

            ' A failed story read is the one critical outcome here. The check below then ends
            ' extraction before the frame-to-story map is built from an empty story list.
            ExtractStories()
            xAppViewer.ProgressBar.Remove(eGeometry.STORY, eMessageType.OK)
            Select Case tMsg.FinalOutCome.MsgType
                Case eMessageType.CricalError
                    Exit Sub
            End Select
            ' Must run after ExtractStories, because it asks ETABS for the frames on each story
            ' name stored in myModal.Stories.
            PopulateStoryInfoForFrames()
            Select Case tMsg.FinalOutCome.MsgType
                Case eMessageType.CricalError
                    Exit Sub
            End Select

            'Extract points
            xAppViewer.ProgressBar.Add(eGeometry.Joints)

            ' Points must be extracted before area objects, since ExtractAreaObjects resolves each
            ' slab corner through myModelPoints.
            ExtractPoints()
            xAppViewer.ProgressBar.Remove(eGeometry.Joints, eMessageType.OK)
            Select Case tMsg.FinalOutCome.MsgType
                Case eMessageType.CricalError
                    Exit Sub
            End Select

            'Extract Frame objects

            xAppViewer.ProgressBar.Add(eGeometry.FRAMES)

            ExtractFrames()
            xAppViewer.ProgressBar.Remove(eGeometry.FRAMES, eMessageType.OK)
            Select Case tMsg.FinalOutCome.MsgType
                Case eMessageType.CricalError
                    Exit Sub
            End Select

            'Extract Shells
            If xAppViewer.UploadOptions.AreaObjects Then
                xAppViewer.ProgressBar.Add(eGeometry.AREAOBJECTS)
                ExtractAreaObjects()
                xAppViewer.ProgressBar.Remove(eGeometry.AREAOBJECTS, eMessageType.OK)
            End If

            'Save model information
            xAppViewer.Logger.WriteLog(xMessages.ModelExtractionComplete, eLogType.Info, True, True)

            xAppViewer.Logger.WriteLog(xMessages.SavingModelGeometry, eLogType.Info, True, False)
            ' Geometry and stats are saved as two separate calls under the user ID and the chosen
            ' model name. The description is copied into the stats just before the second call.
            BLogic.SaveETABSModel(InParam.UserID, xAppViewer.UploadOptions.ModelName, myModal)
            myModelStats.Description = xAppViewer.UploadOptions.ModelDescription
            BLogic.SaveETABSModelStats(InParam.UserID, xAppViewer.UploadOptions.ModelName, myModelStats)

        Catch ex As cCancelProcessException
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            Throw ex
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Reads all stories in one API call and adds them to myModal.Stories in the order ETABS
    ''' returns them. The eight output arrays are read in parallel by index, so entry i of each
    ''' array describes the same story. A nonzero return is a critical error, which stops
    ''' ExtractETABSModel.
    ''' </summary>
    Private Sub ExtractStories()
        Dim mNoOfStories As Integer = 0
        Dim mStoryNames(), mSimilarStoryName() As String
        Dim mStoryElevation(), mStoryHeight(), mSpliceHeight() As Double
        Dim mIsMasterStory(), mSpliceAbove() As Boolean

        xAppViewer.Logger.WriteLog(xMessages.ExtractingStories, eLogType.Info, True, True)


        If (SapModel.Story.GetStories(mNoOfStories, mStoryNames, mStoryElevation, mStoryHeight, mIsMasterStory, mSimilarStoryName, mSpliceAbove, mSpliceHeight) = 0) Then
            xAppViewer.Logger.WriteLog(String.Format("{0}={1}", xMessages.TotalStories, mNoOfStories.ToString), eLogType.Info, True, False)
            myModelStats.NoOfStories = mNoOfStories

            For mCtr As Integer = 0 To mNoOfStories - 1
                Dim mStory As New cStoryInfo With {.StoryName = mStoryNames(mCtr), .StoryElevation = mStoryElevation(mCtr), .StoryHeight = mStoryHeight(mCtr), .IsMasterStory = mIsMasterStory(mCtr), .SimilarToStory = mSimilarStoryName(mCtr), .SpliceAbove = mSpliceAbove(mCtr), .SpliceHeight = mSpliceHeight(mCtr)}
                myModal.Stories.Add(mStory)
            Next
        Else
            tMsg.AddMessage(xMessages.FailedToExtractStories, eMessageType.CricalError)
        End If

    End Sub


    ''' <summary>
    ''' Builds one cPoint per point, adds the same instance to myModal.Joints, myModelPoints and
    ''' myAutoMeshedPoints, and checks for cancellation after each one. When any load case is
    ''' selected it reads analysis elements (PointElm) rather than drawn objects (PointObj).
    ''' ExtractAreaObjects makes the same choice, so the point names it looks up come from the same
    ''' list.
    ''' </summary>
    Private Sub ExtractPoints()

        Dim mNoOfPoints As Integer
        Dim mAllNodes() As String

        xAppViewer.Logger.WriteLog(xMessages.ExtractingPoints, eLogType.Info, True, True)

        If xAppViewer.UploadOptions.SelectedLoadCases.Count > 0 Then
            ' The return codes of these name-list calls are not checked. On failure the count
            ' stays at its default of zero, so no points are added.
            SapModel.PointElm.GetNameList(mNoOfPoints, mAllNodes)
        Else
            SapModel.PointObj.GetNameList(mNoOfPoints, mAllNodes)
        End If


        xAppViewer.Logger.WriteLog(String.Format("{0}={1}", xMessages.TotalPoints, mNoOfPoints.ToString), eLogType.Info, True, False)
        myModelStats.NoOfPoints = mNoOfPoints

        For mCtr As Integer = 0 To mNoOfPoints - 1

            ' Logs a progress line for every point, counting from zero. For example, with 3 points
            ' the lines read "0 out of 3", "1 out of 3" and "2 out of 3".
            xAppViewer.Logger.WriteLog(String.Format("{0} out of {1} joints extracted.", mCtr.ToString, mNoOfPoints.ToString), eLogType.Info, True, False)

            Dim mPointRestrains() As Boolean = Nothing
            Dim mPointName As String = String.Empty
            Dim mX, mY, mZ As Double
            mX = 0
            mY = 0
            mZ = 0

            mPointName = mAllNodes(mCtr)

            If xAppViewer.UploadOptions.SelectedLoadCases.Count > 0 Then
                SapModel.PointElm.GetCoordCartesian(mPointName, mX, mY, mZ)
                SapModel.PointElm.GetRestraint(mPointName, mPointRestrains)
            Else
                SapModel.PointObj.GetCoordCartesian(mPointName, mX, mY, mZ)
                SapModel.PointObj.GetRestraint(mPointName, mPointRestrains)
            End If


            Dim mPoint As cPoint

            ' A point is marked restrained if any entry of its restraint array is True. Only
            ' restrained points have their coordinates passed through cCommon.FormatValue(..., 5)
            ' and keep the restraint array; free points keep the raw coordinates.
            If Not (mPointRestrains Is Nothing) AndAlso mPointRestrains.ToList.Contains(True) Then
                mPoint = New cPoint(mPointName, cCommon.FormatValue(mX, 5), cCommon.FormatValue(mY, 5), cCommon.FormatValue(mZ, 5), mPointRestrains)
                mPoint.Restraint = True
            Else
                mPoint = New cPoint(mPointName, mX, mY, mZ)
                mPoint.Restraint = False
            End If

            myModal.Joints.Add(mPoint)
            ' A repeated point name would make Dictionary.Add throw ArgumentException. That ends
            ' ExtractETABSModel through its general catch, which logs and rethrows.
            myModelPoints.Add(mPointName, mPoint)
            myAutoMeshedPoints.Add(mPoint)

            If xAppViewer.ProgressBar.Cancel Then
                Throw New cCancelProcessException()
            End If
        Next

    End Sub


    ''' <summary>
    ''' Reads every frame in one GetAllFrames call and builds a cFrameObject for each frame that has
    ''' a real section. The section itself is read only the first time its name appears. Each frame
    ''' refers to its section by its index in myModal.FrameSections, stored as a string. Any error
    ''' other than cancellation becomes a critical message in tMsg, which stops ExtractETABSModel.
    ''' </summary>
    Private Sub ExtractFrames()

        Dim mNoOfFrames As Integer = 0
        Dim mFrameNames(), mSectionName(), mStorName(), mPointName1(), mPointName2() As String
        Dim Point1X(), Point1Y(), Point1Z(), Point2X(), Point2Y(), Point2Z(), LocalAxesAngle() As Double
        Dim Offset1X(), Offset2X(), Offset1Y(), Offset2Y(), Offset1Z(), Offset2Z() As Double
        Dim CardinalPoint() As Integer
        ' Passed ByRef to GetAllFrames as the coordinate system, so the end coordinates are
        ' requested in "Global".
        Dim mCoordSystem As String = "Global"

        xAppViewer.Logger.WriteLog(xMessages.ExtractingFrames, eLogType.Info, True, True)

        Try
            ' The list is cleared first so that only frames from this call are kept.
            myModal.Frames.Clear()
            If SapModel.FrameObj.GetAllFrames(mNoOfFrames, mFrameNames, mSectionName, mStorName, mPointName1, mPointName2, Point1X, Point1Y, Point1Z, Point2X, Point2Y, Point2Z, LocalAxesAngle, Offset1X, Offset2X, Offset1Y, Offset2Y, Offset1Z, Offset2Z, CardinalPoint, mCoordSystem) = 0 Then

                ' The count includes frames that the loop below skips for having no section.
                myModelStats.NoOfFrames = mNoOfFrames

                For mCtr As Integer = 0 To mNoOfFrames - 1
                    xAppViewer.Logger.WriteLog(String.Format("{0} out of {1} frames extracted.", mCtr.ToString, mNoOfFrames.ToString), eLogType.Info, True, False)

                    Dim mSAuto As String = String.Empty
                    Dim mName As String = mFrameNames(mCtr).Trim

                    ' These end points are new cPoint instances built from the coordinates
                    ' GetAllFrames returns. They are not the instances stored in myModelPoints.
                    Dim iPoint As New cPoint(mPointName1(mCtr), Point1X(mCtr), Point1Y(mCtr), Point1Z(mCtr))
                    Dim jPoint As New cPoint(mPointName2(mCtr), Point2X(mCtr), Point2Y(mCtr), Point2Z(mCtr))

                    ' Bounds of 3 give four elements. Only indices 0 to 2 are set, with end-1
                    ' offsets in mOffsets1 and end-2 offsets in mOffsets2. Index 3 stays
                    ' 0.
                    Dim mOffsets1(3), mOffsets2(3) As Double
                    mOffsets1(0) = Offset1X(mCtr)
                    mOffsets1(1) = Offset1Y(mCtr)
                    mOffsets1(2) = Offset1Z(mCtr)
                    mOffsets2(0) = Offset2X(mCtr)
                    mOffsets2(1) = Offset2Y(mCtr)
                    mOffsets2(2) = Offset2Z(mCtr)

                    Dim mSecIndex As Integer = 0

                    ' Frames whose section is "None", in any letter case, or empty are skipped
                    ' entirely: no section is read and no frame is added.
                    If Not (mSectionName(mCtr) = "None" Or String.IsNullOrEmpty(mSectionName(mCtr))) Then
                        ' The lookup by name uses the = operator, so under Option Compare Text it
                        ' ignores letter case.
                        Dim mSection As cPropFrameXS = myModal.FrameSections.Find(Function(x) x.N = mSectionName(mCtr))

                        Dim myFrame As cFrameObject
                        If (mSection Is Nothing) Then
                            Dim mSec As cPropFrameXS = GetFrameSection(mSectionName(mCtr), mName)
                            myModal.FrameSections.Add(mSec)
                            ' A new section goes at the end of the list, so its index is Count -
                            ' 1. For example, with sections W1 and W2 already stored, a new W3
                            ' gets index 2, and the frame stores the string "2".
                            mSecIndex = myModal.FrameSections.Count - 1
                        Else
                            mSecIndex = myModal.FrameSections.IndexOf(mSection)
                        End If

                        ' The frame is given the section's list index as a string, not its name.
                        myFrame = New cFrameObject(mName, mSecIndex.ToString, iPoint, jPoint, LocalAxesAngle(mCtr))

                        SapModel.FrameObj.GetSection(mName, mSectionName(mCtr), mSAuto)

                        ' Uses the two four-slot offset arrays filled above together with the
                        ' frame's cardinal point from GetAllFrames.
                        myFrame.SetInsertionPoints(mOffsets1, mOffsets2, CardinalPoint(mCtr))

                        ' The story name comes straight from GetAllFrames. FrameStories is not
                        ' consulted here.
                        myFrame.SN = mStorName(mCtr)
                        myModal.Frames.Add(myFrame)

                        ' The cancel check runs only for frames that were added, so a long run of
                        ' frames without sections is not interrupted.
                        If xAppViewer.ProgressBar.Cancel Then
                            Throw New cCancelProcessException()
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
    ''' Works in two passes. First it reads every area property and records its thickness; then it
    ''' reads every area object or element as a cSlab with its property name, corner points and
    ''' design orientation. Corner points are resolved through myModelPoints, so ExtractPoints must
    ''' have run with the same load-case selection. If the property name list cannot be read, the
    ''' slab pass is skipped and only a warning is added.
    ''' </summary>
    Private Sub ExtractAreaObjects()
        Dim mNoOfAreaObjects As Integer = 0
        Dim mAreaNames() As String = Nothing
        Dim mDeckType As ETABS2016.eDeckType
        Dim mShellType As ETABS2016.eShellType
        Dim mMatProp As String = String.Empty
        Dim mThickness As Double
        Dim mColor As Integer
        Dim mNotes As String = String.Empty
        Dim mGuid As String = String.Empty
        Dim mWallPropType As ETABS2016.eWallPropType
        Dim mSlabType As ETABS2016.eSlabType
        Dim mPropType As Integer = 0

        xAppViewer.Logger.WriteLog(xMessages.ExtractingAreaObject, eLogType.Info, True, True)

        ' PropAreas is replaced, not cleared, so a list left by an earlier run is dropped.
        myModal.PropAreas = New List(Of cPropArea)

        ' mPropType is passed as 0 in the property-type slot of GetNameList.
        If SapModel.PropArea.GetNameList(mNoOfAreaObjects, mAreaNames, mPropType) = 0 Then
            For mCtr As Integer = 0 To mNoOfAreaObjects - 1
                Dim mProp As New cPropArea
                mProp.N = mAreaNames(mCtr)

                ' Each property is tried as a deck, a wall and a slab in turn. The same mProp
                ' object is added once for every getter that returns 0, and its T ends up holding
                ' the thickness from the last of those calls.
                If SapModel.PropArea.GetDeck(mAreaNames(mCtr), mDeckType, mShellType, mMatProp, mThickness, mColor, mNotes, mGuid) = 0 Then
                    mProp.T = mThickness
                    myModal.PropAreas.Add(mProp)
                End If

                If SapModel.PropArea.GetWall(mAreaNames(mCtr), mWallPropType, mShellType, mMatProp, mThickness, mColor, mNotes, mGuid) = 0 Then
                    mProp.T = mThickness
                    myModal.PropAreas.Add(mProp)
                End If

                If SapModel.PropArea.GetSlab(mAreaNames(mCtr), mSlabType, mShellType, mMatProp, mThickness, mColor, mNotes, mGuid) = 0 Then
                    mProp.T = mThickness
                    myModal.PropAreas.Add(mProp)
                End If

                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException()
                End If
            Next

            myModal.Slabs = New List(Of cSlab)

            ' The slab pass reuses mNoOfAreaObjects and mAreaNames, overwriting the property names
            ' from the first pass.
            If xAppViewer.UploadOptions.SelectedLoadCases.Count > 0 Then
                SapModel.AreaElm.GetNameList(mNoOfAreaObjects, mAreaNames)
            Else
                SapModel.AreaObj.GetNameList(mNoOfAreaObjects, mAreaNames)
            End If
            myModelStats.NoOfAreaObjects = mNoOfAreaObjects

            xAppViewer.Logger.WriteLog(String.Format("{0}={1}", xMessages.TotalAreasObjects, mNoOfAreaObjects.ToString), eLogType.Info, True, False)
            xAppViewer.Logger.WriteLog(xMessages.ExtractingAreaObject, eLogType.Info, True, True)

            For mCtr As Integer = 0 To mNoOfAreaObjects - 1
                xAppViewer.Logger.WriteLog(String.Format("{0} out of {1} shells extracted.", mCtr.ToString, mNoOfAreaObjects.ToString), eLogType.Info, True, False)

                Dim mNumberPoints As Integer = 0
                Dim mPoints() As String = Nothing
                Dim mAreaPropName As String
                mAreaPropName = String.Empty

                Dim mOrientation As ETABS2016.eAreaDesignOrientation = 0

                Dim mSlab As New cSlab
                mSlab.N = mAreaNames(mCtr)


                If xAppViewer.UploadOptions.SelectedLoadCases.Count > 0 Then
                    ' In the element branch a slab is added only when GetPoints succeeds. The
                    ' object branch below ignores the return codes and always adds the slab.
                    If SapModel.AreaElm.GetPoints(mAreaNames(mCtr), mNumberPoints, mPoints) = 0 Then
                        SapModel.AreaElm.GetProperty(mAreaNames(mCtr), mAreaPropName)

                        mSlab.PN = mAreaPropName

                        For j As Integer = 0 To mNumberPoints - 1
                            ' The indexer throws KeyNotFoundException for a corner name that
                            ' ExtractPoints did not store.
                            Dim myPoint As cPoint = myModelPoints(mPoints(j))
                            mSlab.PT.Add(myPoint)
                        Next

                        ' The orientation is read from AreaObj in both branches and passed the
                        ' same name that was used with AreaElm. It is stored as the enum's name
                        ' text.
                        SapModel.AreaObj.GetDesignOrientation(mAreaNames(mCtr), mOrientation)
                        mSlab.O = mOrientation.ToString
                        myModal.Slabs.Add(mSlab)
                    End If
                Else
                    SapModel.AreaObj.GetPoints(mAreaNames(mCtr), mNumberPoints, mPoints)
                    SapModel.AreaObj.GetProperty(mAreaNames(mCtr), mAreaPropName)

                    mSlab.PN = mAreaPropName

                    For j As Integer = 0 To mNumberPoints - 1
                        Dim myPoint As cPoint = myModelPoints(mPoints(j))
                        mSlab.PT.Add(myPoint)
                    Next

                    SapModel.AreaObj.GetDesignOrientation(mAreaNames(mCtr), mOrientation)
                    mSlab.O = mOrientation.ToString
                    myModal.Slabs.Add(mSlab)
                End If


                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException()
                End If
            Next
        Else
            tMsg.AddMessage(xMessages.FailedExtractingArea, eMessageType.Warning)
        End If

    End Sub

    ''' <summary>
    ''' Fills a new cLoads from four optional load kinds, each behind its own upload flag. Every API
    ''' call asks for the group "ALL" (eItemType.Group) and treats any return other than 1 as
    ''' success. The output arrays are shared between the calls and overwritten by each one. A
    ''' failed call adds only a warning.
    ''' </summary>
    Private Sub ExtractLoads(inUploadOption As cUploadOptions)
        myLoads = New cLoads

        Dim mNoOfItems As Integer = 0
        Dim mType() As Integer = Nothing
        Dim mDir() As Integer = Nothing
        Dim mCoordinateSys() As String = Nothing
        Dim mRelDistA() As Double = Nothing
        Dim mRelDistB() As Double = Nothing
        Dim mDist1() As Double = Nothing
        Dim mDist2() As Double = Nothing
        Dim mVal1() As Double = Nothing
        Dim mVal2() As Double = Nothing

        Dim mFrameName() As String = Nothing
        Dim mLoadPatt() As String = Nothing
        Dim mPatternName() As String = Nothing
        Dim mLCStep() As Integer = Nothing
        Dim mU1() As Double = Nothing
        Dim mU2() As Double = Nothing
        Dim mU3() As Double = Nothing
        Dim mR1() As Double = Nothing
        Dim mR2() As Double = Nothing
        Dim mR3() As Double = Nothing

        If (inUploadOption.FrameLoadDistributed) Then
            ' The distributed-load list is created before the call, so it exists even when the
            ' call fails. The other three lists are created only after a successful call.
            myLoads.FrameDistributedLoads = New List(Of cDistributedLoad)

            If (SapModel.FrameObj.GetLoadDistributed("ALL", mNoOfItems, mFrameName, mLoadPatt, mType, mCoordinateSys, mDir, mRelDistA, mRelDistB, mDist1, mDist2, mVal1, mVal2, ETABS2016.eItemType.Group) <> 1) Then
                For mCtr As Integer = 0 To mNoOfItems - 1
                    Dim myFrameLoad As New cDistributedLoad(mFrameName(mCtr), mLoadPatt(mCtr), mType(mCtr), mDir(mCtr), mRelDistA(mCtr), mRelDistB(mCtr), mDist1(mCtr), mDist2(mCtr), mVal1(mCtr), mVal2(mCtr))
                    myLoads.FrameDistributedLoads.Add(myFrameLoad)
                Next
            Else
                tMsg.AddMessage("Failed to extract frame distributed loads.", eMessageType.Warning)
            End If
        End If

        If (inUploadOption.FrameLoadPoint) Then
            If (SapModel.FrameObj.GetLoadPoint("ALL", mNoOfItems, mFrameName, mLoadPatt, mType, mCoordinateSys, mDir, mRelDistA, mDist1, mVal1, ETABS2016.eItemType.Group) <> 1) Then
                myLoads.FramePointLoads = New List(Of cPointLoad)
                For mCtr As Integer = 0 To mNoOfItems - 1
                    Dim myFrameLoad As New cPointLoad(mFrameName(mCtr), mLoadPatt(mCtr), mType(mCtr), mDir(mCtr), mRelDistA(mCtr), mDist1(mCtr), mVal1(mCtr))
                    myLoads.FramePointLoads.Add(myFrameLoad)
                Next
            Else
                tMsg.AddMessage("Failed to extract point loads.", eMessageType.Warning)
            End If
        End If

        If (inUploadOption.FrameLoadTemp) Then
            If (SapModel.FrameObj.GetLoadTemperature("ALL", mNoOfItems, mFrameName, mLoadPatt, mType, mVal1, mPatternName, ETABS2016.eItemType.Group) <> 1) Then
                myLoads.FrameTemperatureLoads = New List(Of cTemperatureLoad)
                For mCtr As Integer = 0 To mNoOfItems - 1
                    Dim myFrameLoad As New cTemperatureLoad(mFrameName(mCtr), mLoadPatt(mCtr), mType(mCtr), mVal1(mCtr), mPatternName(mCtr))
                    myLoads.FrameTemperatureLoads.Add(myFrameLoad)
                Next
            Else
                tMsg.AddMessage("Failed to extract frame temperature loads.", eMessageType.Warning)
            End If
        End If

        If (inUploadOption.PointLoadDips) Then
            ' Point displacement results reuse the mFrameName array, which here holds point names.
            If (SapModel.PointObj.GetLoadDispl("ALL", mNoOfItems, mFrameName, mLoadPatt, mLCStep, mCoordinateSys, mU1, mU2, mU3, mR1, mR2, mR3, ETABS2016.eItemType.Group) <> 1) Then
                myLoads.PointDispLoads = New List(Of cPointDisplacementLoad)
                For mCtr As Integer = 0 To mNoOfItems - 1
                    Dim myFrameLoad As New cPointDisplacementLoad(mFrameName(mCtr), mLoadPatt(mCtr), mLCStep(mCtr), mU1(mCtr), mU2(mCtr), mU3(mCtr), mR1(mCtr), mR2(mCtr), mR3(mCtr))
                    myLoads.PointDispLoads.Add(myFrameLoad)
                Next
            Else
                tMsg.AddMessage("Failed to extract point displacement loads.", eMessageType.Warning)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds one cMaterial per material for which all three property calls return 0. AndAlso stops
    ''' at the first failing call, so that material is skipped silently. Any exception becomes a
    ''' warning, so material problems never stop geometry extraction.
    ''' </summary>
    Private Sub ExtractMaterial()
        Dim mTotalMat As Integer = 0
        Dim mMatNames() As String
        Dim E As Double = 0
        Dim U As Double = 0
        Dim A As Double = 0
        Dim G As Double = 0
        Dim W As Double = 0
        Dim M As Double = 0
        Dim Temp As Double = 0
        Dim MatType As ETABS2016.eMatType = ETABS2016.eMatType.Steel
        Dim SymType As Integer = -1

        ' The list is replaced before the name lookup, so it exists, possibly empty, even if the
        ' lookup fails.
        myModal.Materials = New List(Of cMaterial)

        'Get total number of materials and names of each material
        Try
            ' If the name list cannot be read, no material is added and no message is written.
            If (SapModel.PropMaterial.GetNameList(mTotalMat, mMatNames) = 0) Then
                For i As Integer = 0 To mTotalMat - 1
                    If (SapModel.PropMaterial.GetMPIsotropic(mMatNames(i), E, U, A, G) = 0) AndAlso (SapModel.PropMaterial.GetWeightAndMass(mMatNames(i), W, M, Temp) = 0) AndAlso
                                (SapModel.PropMaterial.GetTypeOAPI(mMatNames(i), MatType, SymType) = 0) Then
                        ' The first two GetWeightAndMass outputs are stored as W and M. Temp
                        ' is not stored.
                        Dim mat As New cMaterial(mMatNames(i), MatType.ToString, E, U, A, G, W, M)
                        myModal.Materials.Add(mat)
                    End If
                Next
            End If
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage("Failed to extract material data.", eMessageType.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the story recorded in FrameStories for the frame, or an empty string when the frame
    ''' was not found on any story.
    ''' </summary>
    Private Function GetStoryName(inFrameName As String) As String
        Dim mStoryName As String = String.Empty

        If FrameStories.ContainsKey(inFrameName) Then
            mStoryName = FrameStories(inFrameName)
        End If

        Return mStoryName
    End Function

    ''' <summary>
    ''' Walks the stories in myModal.Stories order and asks ETABS for the frames on each one. A
    ''' frame listed on several stories keeps the first story and the repeat is only logged. For
    ''' example, a column returned for both Story2 and Story3, in that order, is mapped to Story2. A
    ''' failed lookup for any story adds a critical message and returns at once, leaving the map
    ''' partly filled.
    ''' </summary>
    Private Sub PopulateStoryInfoForFrames()
        xAppViewer.Logger.WriteLog(xMessages.PopulatingStories, eLogType.Info, True, False)
        For mStoryCount As Integer = 0 To myModal.Stories.Count - 1
            Dim FrameCount As Integer = 0
            ' A one-element array is only the starting value for the ByRef output. The loop reads
            ' no further than FrameCount.
            Dim mArrFrames(0) As String

            If (SapModel.FrameObj.GetNameListOnStory(myModal.Stories(mStoryCount).StoryName, FrameCount, mArrFrames) = 0) Then
                For mIndex As Integer = 0 To FrameCount - 1
                    If Not FrameStories.ContainsKey(mArrFrames(mIndex)) Then
                        FrameStories.Add(mArrFrames(mIndex), myModal.Stories(mStoryCount).StoryName)
                    Else
                        xAppViewer.Logger.WriteLog($"Frames {mArrFrames(mIndex)} exists in story {FrameStories.Item(mArrFrames(mIndex))} and story {myModal.Stories(mStoryCount).StoryName}.", eLogType.Info, True, False)
                    End If

                Next
            Else
                tMsg.AddMessage(xMessages.FailedExtractingStoryData, eMessageType.CricalError)
                Exit Sub
            End If

        Next
    End Sub

    ''' <summary>
    ''' Performs the same steps as SaveJointDisplacement, with the same step limit, chunk size and
    ''' JointDisplacement.txt file name in the load-case results directory. The rules for that
    ''' method apply here as well.
    ''' </summary>
    Private Sub SaveJointDisplacementOld(InParam As cLaunchParam, inLoadCase As String, inSapModel As ETABS2016.cSapModel, inLoadPatternType As ETABS2016.eLoadPatternType)
        Dim mLoadCase() As String = {""}
        Dim mStepType() As String = {""}
        Dim mStepNum() As Double = {0}

        Dim mU1() As Double = {0}
        Dim mU2() As Double = {0}
        Dim mU3() As Double = {0}
        Dim mR1() As Double = {0}
        Dim mR2() As Double = {0}
        Dim mR3() As Double = {0}

        Dim mElm() As String = Nothing
        Dim mPoint() As String = Nothing
        Dim mMaxStepNum As Integer = 12
        Dim mItemTypeElement As ETABS2016.eItemTypeElm = ETABS2016.eItemTypeElm.GroupElm

        Dim mWriteLine As String = ","
        Dim mJointsFile As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "JointDisplacement.txt"

        If File.Exists(mJointsFile) Then
            File.Delete(mJointsFile)
        End If

        My.Computer.FileSystem.WriteAllText(mJointsFile, "[", True)

        Dim mCount As Integer = 0
        Dim mLines As New List(Of cJointDisplacement)

        inSapModel.Results.Setup.SetOptionModeShape(0, 0, True)
        inSapModel.Results.JointDispl("ALL", mItemTypeElement, mCount, mPoint, mElm, mLoadCase, mStepType, mStepNum, mU1, mU2, mU3, mR1, mR2, mR3)

        For mPointCount As Integer = 0 To mCount - 1
            If mStepNum(mPointCount) <= mMaxStepNum Then
                Dim mJointDispl As New cJointDisplacement With {.Obj = mPoint(mPointCount), .Elm = mElm(mPointCount), .LoadCase = mLoadCase(mPointCount), .LoadType = inLoadPatternType.ToString, .StepType = mStepType(mPointCount), .StepNum = mStepNum(mPointCount),
                                                                .U1 = cCommon.FormatValue(mU1(mPointCount), 5), .U2 = cCommon.FormatValue(mU2(mPointCount), 5), .U3 = cCommon.FormatValue(mU3(mPointCount), 5), .R1 = cCommon.FormatValue(mR1(mPointCount), 5), .R2 = cCommon.FormatValue(mR2(mPointCount), 5), .R3 = cCommon.FormatValue(mR3(mPointCount), 5)}
                mLines.Add(mJointDispl)

                If (mPointCount + 1) = mCount Then
                    mWriteLine = ""
                End If

                If mLines.Count > 500 Or mWriteLine = "" Then
                    Dim mLine As String = cCommon.ConvertToJson(mLines).Replace("[", "").Replace("]", "") & mWriteLine
                    My.Computer.FileSystem.WriteAllText(mJointsFile, mLine, True)
                    mLines.Clear()
                End If
                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException()
                End If

                Application.DoEvents()
            End If
        Next

        If (mLines.Count > 0) Then
            Dim mLine As String = cCommon.ConvertToJson(mLines).Replace("[", "").Replace("]", "")
            My.Computer.FileSystem.WriteAllText(mJointsFile, mLine, True)
            mLines.Clear()
        End If

        My.Computer.FileSystem.WriteAllText(mJointsFile, "]", True)
        cResultsIO.CompressFile(mJointsFile, True, ".txt")
    End Sub

    ''' <summary>
    ''' Writes the displacements of the currently selected load case to JointDisplacement.txt in
    ''' that case's results directory, as one JSON array built in chunks. Only results with a step
    ''' number up to 12 are kept. The six values are passed through cCommon.FormatValue(..., 5). The
    ''' file is compressed afterwards. GetAnalysisResults must select exactly this case for output
    ''' before calling, because the API call returns whatever is selected.
    ''' </summary>
    Private Sub SaveJointDisplacement(InParam As cLaunchParam, inLoadCase As String, inSapModel As ETABS2016.cSapModel, inLoadPatternType As ETABS2016.eLoadPatternType)
        Dim mLoadCase() As String = {""}
        Dim mStepType() As String = {""}
        Dim mStepNum() As Double = {0}

        Dim mU1() As Double = {0}
        Dim mU2() As Double = {0}
        Dim mU3() As Double = {0}
        Dim mR1() As Double = {0}
        Dim mR2() As Double = {0}
        Dim mR3() As Double = {0}

        Dim mElm() As String = Nothing
        Dim mPoint() As String = Nothing
        ' Results with a step number above 12 are dropped, which caps the number of steps kept per
        ' point.
        Dim mMaxStepNum As Integer = 12
        Dim mItemTypeElement As ETABS2016.eItemTypeElm = ETABS2016.eItemTypeElm.GroupElm

        Dim mWriteLine As String = ","
        Dim mJointsFile As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "JointDisplacement.txt"

        ' The file is deleted first because every write below appends, so a rerun would otherwise
        ' add to the old array.
        If File.Exists(mJointsFile) Then
            File.Delete(mJointsFile)
        End If

        My.Computer.FileSystem.WriteAllText(mJointsFile, "[", True)

        Dim mCount As Integer = 0
        Dim mLines As New List(Of cJointDisplacement)

        ' Requests all modes, using the all-modes flag with 0 for the first and last mode. The
        ' per-mode variant in SaveJointDisplacementForModal instead selects a single mode.
        inSapModel.Results.Setup.SetOptionModeShape(0, 0, True)
        ' Asks for the group named "ALL" at element level. mCount is set to the number of rows
        ' returned, and the arrays are indexed in parallel up to it.
        inSapModel.Results.JointDispl("ALL", mItemTypeElement, mCount, mPoint, mElm, mLoadCase, mStepType, mStepNum, mU1, mU2, mU3, mR1, mR2, mR3)

        For mPointCount As Integer = 0 To mCount - 1
            If mStepNum(mPointCount) <= mMaxStepNum Then
                Dim mJointDispl As New cJointDisplacement With {.Obj = mPoint(mPointCount), .Elm = mElm(mPointCount), .LoadCase = mLoadCase(mPointCount), .LoadType = inLoadPatternType.ToString, .StepType = mStepType(mPointCount), .StepNum = mStepNum(mPointCount),
                                                                .U1 = cCommon.FormatValue(mU1(mPointCount), 5), .U2 = cCommon.FormatValue(mU2(mPointCount), 5), .U3 = cCommon.FormatValue(mU3(mPointCount), 5), .R1 = cCommon.FormatValue(mR1(mPointCount), 5), .R2 = cCommon.FormatValue(mR2(mPointCount), 5), .R3 = cCommon.FormatValue(mR3(mPointCount), 5)}
                mLines.Add(mJointDispl)

                ' Only the final row can clear the separator. The chunk that holds it is then
                ' written without a trailing comma, so the array ends cleanly.
                If (mPointCount + 1) = mCount Then
                    mWriteLine = ""
                End If

                ' Chunks are written when the buffer passes 500 entries or when the final row is
                ' reached. For example, with 1203 qualifying rows, entries 1 to 501 are written
                ' with a trailing comma, then 502 to 1002, and the last 201 are written without a
                ' comma. Every square bracket is removed from each serialized chunk so that the
                ' pieces join into the single array opened with "[".
                If mLines.Count > 500 Or mWriteLine = "" Then
                    Dim mLine As String = cCommon.ConvertToJson(mLines).Replace("[", "").Replace("]", "") & mWriteLine
                    My.Computer.FileSystem.WriteAllText(mJointsFile, mLine, True)
                    mLines.Clear()
                End If
                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException()
                End If

                Application.DoEvents()
            End If
        Next

        ' Anything still buffered here can only come from rows before a final row that the step
        ' filter skipped. It is written without a separator.
        If (mLines.Count > 0) Then
            Dim mLine As String = cCommon.ConvertToJson(mLines).Replace("[", "").Replace("]", "")
            My.Computer.FileSystem.WriteAllText(mJointsFile, mLine, True)
            mLines.Clear()
        End If

        ' With no rows at all the file holds just "[]".
        My.Computer.FileSystem.WriteAllText(mJointsFile, "]", True)
        cResultsIO.CompressFile(mJointsFile, True, ".txt")
    End Sub
    ''' <summary>
    ''' Writes one JSON file per mode, up to 12 modes, for a modal case into a ModeShapes subfolder
    ''' named 1.txt, 2.txt and so on. Each row carries the mode's period. After each file is
    ''' written, the mode number is added to inLoadCase.Modes. That cLoadCase is the instance held
    ''' in allLoadCases, so BLogic.SaveLoadCases in GetAnalysisResults saves the mode list.
    ''' </summary>
    Private Sub SaveJointDisplacementForModal(InParam As cLaunchParam, inLoadCase As cLoadCase, inSapModel As ETABS2016.cSapModel, inLoadPatternType As ETABS2016.eLoadPatternType)
        Dim mLoadCase() As String = {""}
        Dim mStepType() As String = {""}
        Dim mStepNum() As Double = {0}

        Dim mU1() As Double = {0}
        Dim mU2() As Double = {0}
        Dim mU3() As Double = {0}
        Dim mR1() As Double = {0}
        Dim mR2() As Double = {0}
        Dim mR3() As Double = {0}

        Dim mElm() As String = Nothing
        Dim mPoint() As String = Nothing
        Dim mMaxStepNum As Integer = 12
        Dim mItemTypeElement As ETABS2016.eItemTypeElm = ETABS2016.eItemTypeElm.GroupElm


        ' The mode count is capped at 12 and lowered to the number of periods found for this case.
        ' For example, 8 modal periods give 8 files, and 20 give 12.
        Dim mModeCount As Integer = 12
        Dim mModeShapes As List(Of cModeShape) = GetNaturalPeriod()
        ' String.Equals is used here, so this match is case-sensitive despite Option Compare Text.
        mModeShapes = mModeShapes.FindAll(Function(M) M.LoadCase.Equals(inLoadCase.Name))
        If (mModeShapes.Count < mModeCount) Then
            mModeCount = mModeShapes.Count
        End If

        For mCtr As Integer = 1 To mModeCount
            Dim mModeNo As Integer = mCtr
            Dim mWriteLine As String = ","

            ' The ModeShapes folder is created if needed, and the mode number plus .txt is then
            ' appended to form the file path.
            Dim mJointsFile As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase.Name) & "ModeShapes\"

            If Not Directory.Exists(mJointsFile) Then
                Directory.CreateDirectory(mJointsFile)
            End If

            mJointsFile &= mCtr.ToString & ".txt"

            If File.Exists(mJointsFile) Then
                File.Delete(mJointsFile)
            End If

            My.Computer.FileSystem.WriteAllText(mJointsFile, "[", True)

            Dim mCount As Integer = 0
            Dim mLines As New List(Of cJointDisplacement)

            ' Selects only mode mCtr, so the following call returns displacements for that single
            ' mode.
            inSapModel.Results.Setup.SetOptionModeShape(mCtr, mCtr, False)
            inSapModel.Results.JointDispl("ALL", mItemTypeElement, mCount, mPoint, mElm, mLoadCase, mStepType, mStepNum, mU1, mU2, mU3, mR1, mR2, mR3)

            ' The period for mode n is taken from the nth entry of the filtered list, which relies
            ' on ModalPeriod returning the modes of a case in order.
            Dim myModeShape As cModeShape = mModeShapes(mModeNo - 1)

            For mPointCount As Integer = 0 To mCount - 1
                If mStepNum(mPointCount) <= mMaxStepNum Then
                    ' Mode-shape values are multiplied by 10^9 and rounded to one decimal. For
                    ' example, 1.23456e-8 becomes 12.3456 and is stored as 12.3. Unlike the static
                    ' case, FormatValue is not used.
                    Dim mJointDispl As New cJointDisplacement With {.Obj = mPoint(mPointCount), .Elm = mElm(mPointCount), .LoadCase = mLoadCase(mPointCount), .LoadType = inLoadPatternType.ToString, .StepType = mStepType(mPointCount), .StepNum = mStepNum(mPointCount),
                                                                    .U1 = Math.Round(mU1(mPointCount) * (Math.Pow(10, 9)), 1), .U2 = Math.Round(mU2(mPointCount) * (Math.Pow(10, 9)), 1), .U3 = Math.Round(mU3(mPointCount) * (Math.Pow(10, 9)), 1), .R1 = Math.Round(mR1(mPointCount) * (Math.Pow(10, 9)), 1),
                                                                    .R2 = Math.Round(mR2(mPointCount) * (Math.Pow(10, 9)), 1), .R3 = Math.Round(mR3(mPointCount) * (Math.Pow(10, 9)), 1), .Period = myModeShape.Period}
                    mLines.Add(mJointDispl)

                    If (mPointCount + 1) = mCount Then
                        mWriteLine = ""
                    End If

                    If mLines.Count > 500 Or mWriteLine = "" Then
                        Dim mLine As String = cCommon.ConvertToJson(mLines).Replace("[", "").Replace("]", "") & mWriteLine
                        My.Computer.FileSystem.WriteAllText(mJointsFile, mLine, True)
                        mLines.Clear()
                    End If

                    If xAppViewer.ProgressBar.Cancel Then
                        Throw New cCancelProcessException()
                    End If

                    Application.DoEvents()
                End If
            Next

            If (mLines.Count > 0) Then
                Dim mLine As String = cCommon.ConvertToJson(mLines).Replace("[", "").Replace("]", "")
                My.Computer.FileSystem.WriteAllText(mJointsFile, mLine, True)
                mLines.Clear()
            End If

            My.Computer.FileSystem.WriteAllText(mJointsFile, "]", True)
            cResultsIO.CompressFile(mJointsFile, True, ".txt")
            inLoadCase.Modes.Add(mModeNo.ToString)
        Next
    End Sub
    ''' <summary>
    ''' Writes axial, torsion, shear and moment results for every frame in myModal.Frames to six
    ''' JSON files in the load case's directory. The six lists always grow together, one entry each
    ''' per result row, so checking mAxial alone decides when all six are written in parallel.
    ''' Frames must already be extracted, since only names from myModal.Frames are queried, and the
    ''' load case must be selected for output.
    ''' </summary>
    Private Sub SaveFrameForces(InParam As cLaunchParam, inLoadCase As String, inSapModel As ETABS2016.cSapModel, inLoadPatternType As ETABS2016.eLoadPatternType)
        Dim mShear2 As New List(Of cFrameResult)
        Dim mShear3 As New List(Of cFrameResult)

        Dim mMoment3 As New List(Of cFrameResult)
        Dim mMoment2 As New List(Of cFrameResult)

        Dim mTorsion As New List(Of cFrameResult)
        Dim mAxial As New List(Of cFrameResult)

        ' ObjectElm asks for results of the frame object with the given name, one call per frame.
        Dim mItemType As ETABS2016.eItemTypeElm = ETABS2016.eItemTypeElm.ObjectElm
        Dim NumberResults As Integer = 0
        Dim Obj() As String = Nothing
        Dim ObjSta() As Double = Nothing
        Dim Elm() As String = Nothing
        Dim ElmSta() As Double = Nothing
        Dim LoadCase() As String = Nothing
        Dim StepType() As String = Nothing
        Dim StepNum() As Double = Nothing
        Dim P() As Double = Nothing
        Dim V2() As Double = Nothing
        Dim V3() As Double = Nothing
        Dim T() As Double = Nothing
        Dim M2() As Double = Nothing
        Dim M3() As Double = Nothing
        Dim mWriteLine As String = ","

        Dim mFileAxial As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "AxialForces.txt"
        Dim mFileTorsion As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "Torsion.txt"
        Dim mFileShear2 As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "Shear2.txt"
        Dim mFileShear3 As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "Shear3.txt"
        Dim mFileMoment2 As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "Moment2.txt"
        Dim mFileMoment3 As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "Moment3.txt"

        ' Each file is deleted and then opened with "[", because every later write appends.
        If File.Exists(mFileAxial) Then
            File.Delete(mFileAxial)
        End If
        If File.Exists(mFileTorsion) Then
            File.Delete(mFileTorsion)
        End If
        If File.Exists(mFileShear2) Then
            File.Delete(mFileShear2)
        End If
        If File.Exists(mFileShear3) Then
            File.Delete(mFileShear3)
        End If
        If File.Exists(mFileMoment2) Then
            File.Delete(mFileMoment2)
        End If
        If File.Exists(mFileMoment3) Then
            File.Delete(mFileMoment3)
        End If
        My.Computer.FileSystem.WriteAllText(mFileAxial, "[", True)
        My.Computer.FileSystem.WriteAllText(mFileTorsion, "[", True)
        My.Computer.FileSystem.WriteAllText(mFileShear2, "[", True)
        My.Computer.FileSystem.WriteAllText(mFileShear3, "[", True)
        My.Computer.FileSystem.WriteAllText(mFileMoment2, "[", True)
        My.Computer.FileSystem.WriteAllText(mFileMoment3, "[", True)

        For fCount As Integer = 0 To myModal.Frames.Count - 1
            inSapModel.Results.FrameForce(myModal.Frames(fCount).N, mItemType, NumberResults, Obj, ObjSta, Elm, ElmSta, LoadCase, StepType, StepNum, P, V2, V3, T, M2, M3)
            For fResultCount As Integer = 0 To NumberResults - 1
                Dim mFrameName As String = Obj(fResultCount)

                Dim mStepNo As Double = StepNum(fResultCount)
                Dim mStepType As String = StepType(fResultCount)
                ' Station and most force values are rounded to three decimals. For example, a
                ' station of 2.34567 is stored as 2.346. Torsion is stored unrounded.
                Dim dStation As Double = Math.Round(ObjSta(fResultCount), 3)
                mAxial.Add(New cFrameResult With {.FrameName = mFrameName, .Value = Math.Round(P(fResultCount), 3), .Station = dStation, .StepNum = mStepNo, .StepType = mStepType})
                mTorsion.Add(New cFrameResult With {.FrameName = mFrameName, .Value = T(fResultCount), .Station = dStation, .StepNum = mStepNo, .StepType = mStepType})
                mMoment3.Add(New cFrameResult With {.FrameName = mFrameName, .Value = Math.Round(M3(fResultCount), 3), .Station = dStation, .StepNum = mStepNo, .StepType = mStepType})
                mMoment2.Add(New cFrameResult With {.FrameName = mFrameName, .Value = Math.Round(M2(fResultCount), 3), .Station = dStation, .StepNum = mStepNo, .StepType = mStepType})
                mShear2.Add(New cFrameResult With {.FrameName = mFrameName, .Value = Math.Round(V2(fResultCount), 3), .Station = dStation, .StepNum = mStepNo, .StepType = mStepType})
                mShear3.Add(New cFrameResult With {.FrameName = mFrameName, .Value = Math.Round(V3(fResultCount), 3), .Station = dStation, .StepNum = mStepNo, .StepType = mStepType})
                ' The separator is cleared only on the last result row of the last frame, so only
                ' the final chunk of each file ends without a comma.
                If ((fCount + 1 = myModal.Frames.Count) AndAlso (fResultCount + 1 = NumberResults)) Then
                    mWriteLine = ""
                End If

                ' Chunks are written when more than 500 rows are buffered. For example, at 501
                ' rows all six lists are serialized, appended with a trailing comma and cleared.
                ' Each parallel action touches only its own list and file and reads the shared
                ' separator, so the six writes do not interfere with one another.
                If mAxial.Count > 500 Or mWriteLine = "" Then

                    Parallel.Invoke(Sub()
                                        Dim mLine As String = cCommon.ConvertToJson(mAxial).Replace("[", "").Replace("]", "") & mWriteLine
                                        My.Computer.FileSystem.WriteAllText(mFileAxial, mLine, True)
                                        mAxial.Clear()
                                    End Sub, Sub()
                                                 Dim mLine As String = cCommon.ConvertToJson(mTorsion).Replace("[", "").Replace("]", "") & mWriteLine
                                                 My.Computer.FileSystem.WriteAllText(mFileTorsion, mLine, True)
                                                 mTorsion.Clear()
                                             End Sub, Sub()
                                                          Dim mLine As String = cCommon.ConvertToJson(mShear2).Replace("[", "").Replace("]", "") & mWriteLine
                                                          My.Computer.FileSystem.WriteAllText(mFileShear2, mLine, True)
                                                          mShear2.Clear()
                                                      End Sub, Sub()
                                                                   Dim mLine As String = cCommon.ConvertToJson(mShear3).Replace("[", "").Replace("]", "") & mWriteLine
                                                                   My.Computer.FileSystem.WriteAllText(mFileShear3, mLine, True)
                                                                   mShear3.Clear()
                                                               End Sub, Sub()
                                                                            Dim mLine As String = cCommon.ConvertToJson(mMoment2).Replace("[", "").Replace("]", "") & mWriteLine
                                                                            My.Computer.FileSystem.WriteAllText(mFileMoment2, mLine, True)
                                                                            mMoment2.Clear()
                                                                        End Sub, Sub()
                                                                                     Dim mLine As String = cCommon.ConvertToJson(mMoment3).Replace("[", "").Replace("]", "") & mWriteLine
                                                                                     My.Computer.FileSystem.WriteAllText(mFileMoment3, mLine, True)
                                                                                     mMoment3.Clear()
                                                                                 End Sub)
                End If
                ' Pumps window messages so the Cancel button on the progress bar can register,
                ' then checks it after every result row and again after every frame.
                Application.DoEvents()
                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException()
                End If
            Next
            Application.DoEvents()
            If xAppViewer.ProgressBar.Cancel Then
                Throw New cCancelProcessException()
            End If
        Next
        ' Closes all six arrays in parallel. Each call receives the file and whatever is still
        ' buffered in its list. The files are then compressed with an empty extension argument,
        ' where the joint displacement files pass ".txt".
        Parallel.Invoke(
            Sub()
                cResultsIO.CloseJsonArray(mFileAxial, mAxial)
                cResultsIO.CompressFile(mFileAxial, True, "")
            End Sub,
            Sub()
                cResultsIO.CloseJsonArray(mFileTorsion, mTorsion)
                cResultsIO.CompressFile(mFileTorsion, True, "")
            End Sub,
            Sub()
                cResultsIO.CloseJsonArray(mFileShear2, mShear2)
                cResultsIO.CompressFile(mFileShear2, True, "")
            End Sub,
            Sub()
                cResultsIO.CloseJsonArray(mFileShear3, mShear3)
                cResultsIO.CompressFile(mFileShear3, True, "")
            End Sub,
            Sub()
                cResultsIO.CloseJsonArray(mFileMoment2, mMoment2)
                cResultsIO.CompressFile(mFileMoment2, True, "")
            End Sub,
            Sub()
                cResultsIO.CloseJsonArray(mFileMoment3, mMoment3)
                cResultsIO.CompressFile(mFileMoment3, True, "")
            End Sub)
    End Sub

    ''' <summary>
    ''' Reads one frame section's dimensions from ETABS according to its section type and returns
    ''' them as a cPropFrameXS named after the section. The first depth or diameter output goes into
    ''' H, and the width, flange and web outputs go into BF, TF and TW where the type has them.
    ''' Variable sections carry only their type. Unsupported types are marked NotAvailable and add a
    ''' warning to tMsg. The frame name argument is not used in the body.
    ''' </summary>
    Private Function GetFrameSection(inSectionName As String, inFrameName As String) As cPropFrameXS
        Dim FileName As String = Nothing
        Dim mMatProp As String = Nothing
        Dim h, B, TF, TW As Double
        Dim mT2b, mTfb As Double

        Dim InColor As Integer = 14
        Dim InNotes As String = Nothing
        Dim GUID As String = Nothing
        ' Starts as Variable, and the return code of GetTypeOAPI is not checked, so the type stays
        ' Variable if the call leaves it unchanged.
        Dim mSCTtype As ETABS2016.eFramePropType = ETABS2016.eFramePropType.Variable

        Dim Resultpropid As New cPropFrameXS

        SapModel.PropFrame.GetTypeOAPI(inSectionName, mSCTtype)

        Select Case mSCTtype

            Case ETABS2016.eFramePropType.Channel
                Resultpropid = New cPropFrameXS

                SapModel.PropFrame.GetChannel(inSectionName, FileName, mMatProp, h, B, TF, TW, InColor, InNotes, GUID)
                Resultpropid.H = h
                Resultpropid.BF = B
                Resultpropid.TF = TF
                Resultpropid.TW = TW
                Resultpropid.ST = eSectionTypes.Channel
                Resultpropid.Mat = mMatProp

            Case ETABS2016.eFramePropType.I
                Resultpropid = New cPropFrameXS

                SapModel.PropFrame.GetISection(inSectionName, FileName, mMatProp, h, B, TF, TW, mT2b, mTfb, InColor, InNotes, GUID)
                Resultpropid.H = h
                Resultpropid.BF = B
                Resultpropid.TF = TF
                Resultpropid.TW = TW

                Resultpropid.ST = eSectionTypes.I
                Resultpropid.Mat = mMatProp


            ' For Tee sections the initial object is reused, and dimensions are copied only when
            ' GetTee does not return 1.
            Case ETABS2016.eFramePropType.T
                If SapModel.PropFrame.GetTee(inSectionName, FileName, mMatProp, h, B, TF, TW, InColor, InNotes, GUID) <> 1 Then
                    Resultpropid.H = h
                    Resultpropid.BF = B
                    Resultpropid.TF = TF
                    Resultpropid.TW = TW
                    Resultpropid.ST = eSectionTypes.T
                    Resultpropid.Mat = mMatProp
                End If

            Case ETABS2016.eFramePropType.Rectangular
                Resultpropid = New cPropFrameXS

                SapModel.PropFrame.GetRectangle(inSectionName, FileName, mMatProp, h, B, InColor, InNotes, GUID)
                Resultpropid.H = h
                Resultpropid.BF = B
                Resultpropid.ST = eSectionTypes.Rectangular
                Resultpropid.Mat = mMatProp

            ' Pipe and Circle return an outside size in h, stored in H. Pipe also returns a wall
            ' thickness, stored in TW.
            Case ETABS2016.eFramePropType.Pipe
                SapModel.PropFrame.GetPipe(inSectionName, FileName, mMatProp, h, TW, InColor, InNotes, GUID)
                Resultpropid = New cPropFrameXS

                Resultpropid.H = h
                Resultpropid.TW = TW
                Resultpropid.ST = eSectionTypes.Pipe
                Resultpropid.Mat = mMatProp

            Case ETABS2016.eFramePropType.Circle

                Resultpropid = New cPropFrameXS

                SapModel.PropFrame.GetCircle(inSectionName, FileName, mMatProp, h, InColor, InNotes, GUID)
                Resultpropid.H = h
                Resultpropid.ST = eSectionTypes.Circle
                Resultpropid.Mat = mMatProp

            Case ETABS2016.eFramePropType.Angle
                Resultpropid = New cPropFrameXS

                SapModel.PropFrame.GetAngle(inSectionName, FileName, mMatProp, h, B, TF, TW, InColor, InNotes, GUID)
                Resultpropid.H = h
                Resultpropid.BF = B
                Resultpropid.TF = TF
                Resultpropid.TW = TW
                Resultpropid.ST = eSectionTypes.Angle
                Resultpropid.Mat = mMatProp

            Case ETABS2016.eFramePropType.Box
                Resultpropid = New cPropFrameXS

                SapModel.PropFrame.GetTube(inSectionName, FileName, mMatProp, h, B, TF, TW, InColor, InNotes, GUID)
                Resultpropid.H = h
                Resultpropid.BF = B
                Resultpropid.TF = TF
                Resultpropid.TW = TW
                Resultpropid.ST = eSectionTypes.Box
                Resultpropid.Mat = mMatProp

            Case ETABS2016.eFramePropType.ConcreteTee
                Dim mIsTTBeam As Boolean = False

                Resultpropid = New cPropFrameXS

                Dim mTwF, mTwT As Double
                SapModel.PropFrame.GetConcreteTee(inSectionName, FileName, mMatProp, h, B, TF, mTwF, mTwT, mIsTTBeam, InColor, InNotes, GUID)
                Resultpropid.H = h
                Resultpropid.BF = B
                Resultpropid.TF = TF
                Resultpropid.TwF = mTwF
                Resultpropid.TwT = mTwT
                Resultpropid.ST = eSectionTypes.ConcreteTee
                Resultpropid.Mat = mMatProp

            Case ETABS2016.eFramePropType.Concrete_L
                Dim mMirrorAbout3 As Boolean = False
                Dim mMirrorAbout2 As Boolean = False
                Dim mTwC, mTwT As Double

                Resultpropid = New cPropFrameXS

                SapModel.PropFrame.GetConcreteL(inSectionName, FileName, mMatProp, h, B, TF, mTwC, mTwT, mMirrorAbout2, mMirrorAbout3, InColor, InNotes, GUID)
                Resultpropid.H = h
                Resultpropid.BF = B
                Resultpropid.TF = TF
                Resultpropid.TwC = mTwC
                Resultpropid.TwT = mTwT
                Resultpropid.ST = eSectionTypes.Concrete_L
                Resultpropid.Mat = mMatProp

            Case ETABS2016.eFramePropType.Variable
                Resultpropid = New cPropFrameXS
                Resultpropid.ST = eSectionTypes.Variable

            ' Any other section type produces a section with no dimensions and a warning that
            ' names the type. That warning goes into tMsg, and also to the log through WriteLog.
            Case Else
                Resultpropid = New cPropFrameXS
                Resultpropid.ST = eSectionTypes.NotAvailable
                Dim mMsg As String = $"Frame section of type {mSCTtype.ToString} will appear as rectangular section."
                tMsg.AddMessage(mMsg, eMessageType.Warning)
                xAppViewer.WriteLog(mMsg)
        End Select

        ' The name is set after the Select, so every branch, including the fallback, returns a
        ' section with N filled.
        Resultpropid.N = inSectionName
        Return Resultpropid
    End Function

    ''' <summary>
    ''' Extracts results for every selected load case, one case at a time. First it records which
    ''' selected cases are LinearStatic or Modal in allLoadCases. Then, for each case, it selects
    ''' only that case or combination for output and writes frame forces and joint displacements as
    ''' enabled in the upload options. Combinations are added to allLoadCases with type "combo". The
    ''' list is finally saved with BLogic.SaveLoadCases. Failures for a single case become warnings;
    ''' anything else is logged and rethrown.
    ''' </summary>
    Private Sub GetAnalysisResults(inThreadParam As Object)
        Dim InParam As cLaunchParam = inThreadParam

        Try
            System.Windows.Forms.Application.DoEvents()

            If (Not (SapModel Is Nothing)) Then
                xAppViewer.Logger.WriteLog(xMessages.StartResultExtraction, eLogType.Info, True)

                ' Clearing the output selection first means no case stays selected from an earlier
                ' ETABS session.
                SapModel.Results.Setup.DeselectAllCasesAndCombosForOutput()
                Dim allLoadCases As List(Of cLoadCase) = New List(Of cLoadCase)

                For LCount As Integer = 0 To xAppViewer.UploadOptions.SelectedLoadCases.Count - 1
                    Dim mLoadCase As String = xAppViewer.UploadOptions.SelectedLoadCases(LCount)

                    Dim myLoad As cLoadCase = New cLoadCase()
                    Dim type As ETABS2016.eLoadCaseType = 0
                    Dim sLoadType As ETABS2016.eLoadPatternType = 0
                    Dim sSubType As Integer = 0
                    Dim sDesignTypeOption As Integer = 0
                    Dim sAuto As Integer = 0

                    ' Only selected cases whose type call returns 0 and whose type is LinearStatic
                    ' or Modal enter allLoadCases here. A modal case must be in this list, because
                    ' the joint-displacement step below looks it up by name.
                    If (SapModel.LoadCases.GetTypeOAPI_1(mLoadCase, type, sSubType, sLoadType, sDesignTypeOption, sAuto) = 0 AndAlso (type = ETABS2016.eLoadCaseType.LinearStatic Or type = ETABS2016.eLoadCaseType.Modal)) Then
                        myLoad.Name = mLoadCase
                        myLoad.LoadCaseType = type.ToString
                        allLoadCases.Add(myLoad)
                    End If
                Next

                For LCount As Integer = 0 To xAppViewer.UploadOptions.SelectedLoadCases.Count - 1
                    Dim mLoadCase As String = xAppViewer.UploadOptions.SelectedLoadCases(LCount)

                    ' Names starting with "~" are skipped. StartsWith is a method call, so it is
                    ' not affected by Option Compare Text.
                    If Not mLoadCase.StartsWith("~") Then
                        Dim ltype As ETABS2016.eLoadCaseType = 0
                        Dim sSubType As Integer = 0
                        Dim sLoadType As ETABS2016.eLoadPatternType = 0
                        Dim sDesignTypeOption As Integer = 0
                        Dim sAuto As Integer = 0
                        ' Clears the output selection for every case, so that each Save* call sees
                        ' only the one case or combination selected next.
                        SapModel.Results.Setup.DeselectAllCasesAndCombosForOutput()


                        SapModel.LoadCases.GetTypeOAPI_1(mLoadCase, ltype, sSubType, sLoadType, sDesignTypeOption, sAuto)

                        ' The matching entry comes from AvailableLoadCases, which GetUploadSetting
                        ' built. Its LoadCombo flag decides between case and combination
                        ' selection.
                        Dim LCaseDet As cLoadCaseDetail = xAppViewer.UploadOptions.AvailableLoadCases.Find(Function(LCase) LCase.Name.Equals(mLoadCase))

                        If (Not LCaseDet.LoadCombo) Then
                            ' For a plain case the pattern type is looked up under the case's own
                            ' name and passed on as the LoadType written in each result row.
                            SapModel.LoadPatterns.GetLoadType(mLoadCase, sLoadType)
                            SapModel.Results.Setup.SetCaseSelectedForOutput(mLoadCase, True)
                        Else
                            SapModel.Results.Setup.SetComboSelectedForOutput(mLoadCase, True)

                            Dim myLoad As cLoadCase = New cLoadCase()
                            myLoad.Name = mLoadCase
                            myLoad.LoadCaseType = "combo"
                            allLoadCases.Add(myLoad)
                        End If

                        ' Combinations always get results. Plain cases get them only when they are
                        ' LinearStatic or Modal.
                        If (LCaseDet.LoadCombo Or ltype = ETABS2016.eLoadCaseType.LinearStatic Or ltype = ETABS2016.eLoadCaseType.Modal) Then
                            xAppViewer.Logger.WriteLog($"{xMessages.ExtractResultForLoadCase} {mLoadCase}...", eLogType.Info, True)

                            Try
                                ' Frame forces are never written for modal cases, only joint
                                ' displacements and mode shapes.
                                If (xAppViewer.UploadOptions.FrameForces AndAlso ltype <> ETABS2016.eLoadCaseType.Modal) Then
                                    SaveFrameForces(InParam, mLoadCase, SapModel, sLoadType)
                                End If


                            Catch ex As Exception When Not TypeOf ex Is cCancelProcessException
                                xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                                tMsg.AddMessage($"Failed to extract frame forces for load case {mLoadCase}.", eMessageType.Warning)

                                If TypeOf (ex) Is OutOfMemoryException Then
                                    GC.Collect()
                                End If
                            End Try

                            If (xAppViewer.UploadOptions.JointDisplacement) Then
                                Try
                                    If (ltype = ETABS2016.eLoadCaseType.Modal) Then
                                        ' Passes the cLoadCase instance from allLoadCases, so the
                                        ' mode numbers that SaveJointDisplacementForModal appends
                                        ' are saved with the list.
                                        Dim myModalLoadCase As cLoadCase = allLoadCases.Find(Function(L) L.Name.Equals(mLoadCase))
                                        SaveJointDisplacementForModal(InParam, myModalLoadCase, SapModel, sLoadType)
                                    Else
                                        SaveJointDisplacement(InParam, mLoadCase, SapModel, sLoadType)
                                    End If
                                Catch ex As Exception When Not TypeOf ex Is cCancelProcessException
                                    xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                                    tMsg.AddMessage($"Failed to extract joint displacements for load case {mLoadCase}.", eMessageType.Warning)

                                    If TypeOf (ex) Is OutOfMemoryException Then
                                        GC.Collect()
                                    End If
                                End Try
                            End If
                        End If
                    End If
                Next

                ' Saved only when a model handle existed. The list holds the filtered static and
                ' modal cases from the first loop plus every combination from the second.
                BLogic.SaveLoadCases(InParam.UserId, InParam.ModelId, allLoadCases)
            End If

            xAppViewer.Logger.WriteLog(xMessages.ResultExtractionCompleted, eLogType.Info, True)
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            xAppViewer.Logger.WriteLog($"{xMessages.FailedExtractingResults} {ex.Message}", eLogType.Fatal, True)
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Returns one cModeShape per row of the ModalPeriod output, across every modal case in the
    ''' current output selection, in the order ETABS returns them. If the call does not return 0, an
    ''' empty list comes back, and SaveJointDisplacementForModal then writes no mode files.
    ''' </summary>
    Private Function GetNaturalPeriod() As List(Of cModeShape)
        Dim NumberResults As Integer = -1

        Dim LoadCase() As String = Nothing
        Dim StepType() As String = Nothing
        Dim StepNum() As Double = Nothing
        Dim Period() As Double = Nothing
        Dim UX() As Double = Nothing
        Dim UY() As Double = Nothing
        Dim SumUX() As Double = Nothing
        Dim SumUY() As Double = Nothing
        Dim ModeShapes As List(Of cModeShape) = New List(Of cModeShape)

        If (SapModel.Results.ModalPeriod(NumberResults, LoadCase, StepType, StepNum, Period, UX, UY, SumUX, SumUY) = 0) Then
            For iCount As Integer = 0 To NumberResults - 1
                Dim myModeShape As cModeShape = New cModeShape(LoadCase(iCount), StepType(iCount), StepNum(iCount), Period(iCount), UX(iCount), UY(iCount), SumUX(iCount), SumUY(iCount))
                ModeShapes.Add(myModeShape)
            Next
        End If

        Return ModeShapes
    End Function
    ''' <summary>
    ''' Rebuilds AvailableLoadCases from the analysis status and then decides the selection. Outside
    ''' REMOTE mode it shows the upload options dialog, and only OK counts as True. In REMOTE mode
    ''' it takes the model name from ModelNameAndPath and selects every available case. The result
    ''' is set by assigning to the function name.
    ''' </summary>
    Private Function GetUploadSetting() As Boolean
        Dim numCases As Integer = -1
        Dim sCaseType As ETABS2016.eLoadCaseType
        Dim sSubType As Integer
        Dim sLoadCase() As String = Nothing
        Dim caseStatus() As Integer = Nothing
        Dim sLoadType As ETABS2016.eLoadPatternType = 0
        Dim sDesignTypeOption As Integer = 0
        Dim sAuto As Integer = 0

        xAppViewer.UploadOptions.AvailableLoadCases = New List(Of cLoadCaseDetail)

        ' Any return other than 1 is taken as success, and the case names, statuses and count are
        ' read from the outputs.
        If (SapModel.Analyze.GetCaseStatus(numCases, sLoadCase, caseStatus) <> 1) Then
            For lCtr As Integer = 0 To numCases - 1
                ' Only cases reporting status code 4 are offered. Their RunStatus is set to True.
                If caseStatus(lCtr) = 4 Then
                    Dim myLoad As cLoadCaseDetail = New cLoadCaseDetail()
                    myLoad.Name = sLoadCase(lCtr)
                    myLoad.RunStatus = True

                    ' A finished case is also dropped if its name starts with "~", if its type
                    ' cannot be read, or if it is neither LinearStatic nor Modal. This is the same
                    ' filter GetAnalysisResults applies.
                    If (Not myLoad.Name.StartsWith("~") AndAlso SapModel.LoadCases.GetTypeOAPI_1(myLoad.Name, sCaseType, sSubType, sLoadType, sDesignTypeOption, sAuto) = 0 AndAlso (sCaseType = ETABS2016.eLoadCaseType.LinearStatic Or sCaseType = ETABS2016.eLoadCaseType.Modal)) Then
                        xAppViewer.UploadOptions.AvailableLoadCases.Add(myLoad)
                    End If


                End If
            Next
        End If

        If xAppViewer.ApplicationMode <> eAppMode.REMOTE Then
            Dim mOptionsForm As New fUploadOptions
            ' An exception while showing the dialog is logged and counted as a refusal, so
            ' StartDataExtraction ends with a UserCanceled message.
            Try
                If mOptionsForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                    GetUploadSetting = True
                Else
                    GetUploadSetting = False
                End If
            Catch ex As Exception
                xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                tMsg.AddMessage(xMessages.OptionsError, eMessageType.Warning)
                GetUploadSetting = False
            End Try
        Else
            xAppViewer.UploadOptions.ModelName = Path.GetFileNameWithoutExtension(xAppViewer.ModelNameAndPath)

            ' Every available case is added to SelectedLoadCases. Because that list is never
            ' cleared here, entries already present remain as well.
            For lCtr As Integer = 0 To xAppViewer.UploadOptions.AvailableLoadCases.Count - 1
                xAppViewer.UploadOptions.SelectedLoadCases.Add(xAppViewer.UploadOptions.AvailableLoadCases(lCtr).Name)
            Next

            GetUploadSetting = True
        End If
    End Function


    ''' <summary>
    ''' Runs on its own thread at the end of StartDataExtraction. It exits ETABS unless the mode is
    ''' INTEGRATED, in which case ETABS belongs to the user. The references are cleared in every
    ''' case. Exceptions are only logged, since no caller is waiting on this thread.
    ''' </summary>
    Private Sub ThreadToCloseETABS()
        Try
            If (Not (ETABSObject Is Nothing)) Then
                If (xAppViewer.ApplicationMode <> eAppMode.INTEGRATED) Then
                    ' False is passed for the save flag, so the model is not saved before exit.
                    ETABSObject.ApplicationExit(False)
                End If
            End If
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
        Finally
            ' Clearing both references in Finally happens even when ApplicationExit throws, so
            ' this instance holds no ETABS objects afterwards.
            SapModel = Nothing
            ETABSObject = Nothing
        End Try
    End Sub
End Class
