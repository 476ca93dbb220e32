Option Compare Text

Imports System.IO
Imports SAP2000v19
Imports System.Threading
Imports System.Runtime.Remoting

''' <summary>
''' Extracts one SAP2000 v19 or v20 model through the SAP2000v19 OAPI into myModal and result
''' files, the same way SAPHandler does through SAP2000v1. All OAPI calls go through SapModel,
''' which is set only inside StartDataExtraction.
''' </summary>
Public Class SAPHandlerV19 : Implements IOAPIHandler

#Region "Variables"
    Private SAPObject As SAP2000v19.cOAPI
    Private SapModel As SAP2000v19.cSapModel
    Public myModal As cSAPModal
    Public myResults As cResultsMain
    ''' <summary>
    ''' Joints by name, filled by ExtractPoints. Areas and solids look up their corner joints here.
    ''' </summary>
    Private myModelPoints As Dictionary(Of String, cPoint)
    Private Status As Integer = 0
    Private BLogic As cResultsIO
    Private tMsg As cStatusLog
#End Region

#Region "Initialization"
    ''' <summary>
    ''' No SAP2000 call is made here; SapModel stays Nothing until StartDataExtraction has launched
    ''' or attached to SAP2000.
    ''' </summary>
    Public Sub New(inSAPObject As SAP2000v19.cOAPI, inVersion As String)
        SAPObject = inSAPObject
        SapModel = Nothing
        myModal = New cSAPModal
        myModal.Version = inVersion
        myResults = New cResultsMain
        myModelPoints = New Dictionary(Of String, cPoint)
        Status = 0
        BLogic = New cResultsIO
    End Sub
#End Region

#Region "Main Sub"
    ''' <summary>
    ''' Runs one extraction. In standalone mode it launches SAP2000 and opens ModelId.sdb from
    ''' ModeldPath; otherwise it attaches to the given instance. It then lets the user pick
    ''' options, extracts geometry, extracts results for the chosen cases and saves a preview
    ''' image. Geometry and result problems are reported in the returned cStatusLog.
    ''' Cancellation, connection and unexpected errors are logged and rethrown.
    ''' </summary>
    Public Function StartDataExtraction(ByVal inThreadParam As cLaunchParam) As cStatusLog Implements IOAPIHandler.StartDataExtraction
        Dim mySAPModelPath As String = inThreadParam.ModeldPath & "\" & inThreadParam.ModelId & ".sdb"
        tMsg = New cStatusLog(mySAPModelPath)
        Dim InUnits As eUnits

        Try
            If xAppViewer.ApplicationMode = eAppMode.STANDALONE Then
                xAppViewer.Logger.WriteLog("Launching SAP2000...", eLogType.Info, True, True)

                ' The OAPI returns 0 on success; 1 is taken as failure.
                Status = SAPObject.ApplicationStart(, True)
                If Status = 1 Then
                    xAppViewer.WriteLog(xMessages.FailedToStartSAP2000)
                    tMsg.AddMessage(xMessages.FailedToStartSAP2000, eMessageType.CricalError)
                    Return tMsg
                End If

                SapModel = SAPObject.SapModel

                ' Must be the first call on a new model.
                Status = SapModel.InitializeNewModel()
                If Status = 1 Then
                    xAppViewer.WriteLog(xMessages.FailedToInitializeModel)
                    tMsg.AddMessage(xMessages.FailedToInitializeModel, eMessageType.CricalError)
                    Return tMsg
                End If

                xAppViewer.Logger.WriteLog(xMessages.OpenModel, eLogType.Info, True, True)
                Status = SapModel.File.OpenFile(mySAPModelPath)
                If Status = 1 Then
                    xAppViewer.WriteLog(xMessages.FailedToOpenModel)
                    tMsg.AddMessage(xMessages.FailedToOpenModel, eMessageType.CricalError)
                    Return tMsg
                End If
            Else
                Try
                    xAppViewer.Logger.WriteLog(String.Empty, eLogType.Info, True, False)
                    If SAPObject Is Nothing Then
                        xAppViewer.WriteLog(xMessages.FailedToConnectSAP2000)
                        tMsg.AddMessage(xMessages.FailedToConnectSAP2000, eMessageType.CricalError)
                        Return tMsg
                    End If
                Catch ex As Exception
                    xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                    tMsg.AddMessage($"{xMessages.FailedToConnectSAP2000}. {ex.Message}", eMessageType.CricalError)
                    Return tMsg
                End Try

                SapModel = SAPObject.SapModel
            End If

            ' Everything is read in kN, m and degrees C. myModal.Unit records the model's own
            ' units, and the Finally block puts them back.
            InUnits = SapModel.GetPresentUnits()
            myModal.Unit = InUnits.ToString
            SapModel.SetPresentUnits(eUnits.kN_m_C)

            xAppViewer.Logger.WriteLog(String.Empty, eLogType.Info, True, False)
            If GetUploadSetting() Then
                xAppViewer.Logger.WriteLog(xMessages.StartingDataExtraction, eLogType.Info, True, False)
                ' Lets the log text paint before the progress form opens.
                Application.DoEvents()

                xAppViewer.ProgressBar = New fProgressControl
                xAppViewer.ProgressBar.Show()

                ExtractSAPModel(inThreadParam)

                ' Results are read only when geometry finished with OK or Warning.
                If (tMsg.FinalOutCome.MsgType = eMessageType.OK Or tMsg.FinalOutCome.MsgType = eMessageType.Warning) _
                    AndAlso xAppViewer.UploadOptions.SelectedLoadCases.Count > 0 Then

                    xAppViewer.ProgressBar.Add(eGeometry.RESULTS)
                    ' Results are stored under the upload model name, the key the geometry was
                    ' saved under.
                    inThreadParam.ModelId = xAppViewer.UploadOptions.ModelName

                    Try
                        GetAnalysisResults(inThreadParam)
                        xAppViewer.ProgressBar.Remove(eGeometry.RESULTS, eMessageType.OK)
                    Catch ex As Exception When Not TypeOf ex Is cCancelProcessException
                        xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                        ' A results failure keeps the geometry and only downgrades the outcome to
                        ' a warning.
                        tMsg.AddMessage(xMessages.ResultNotUploaded, eMessageType.Warning)
                        If TypeOf ex Is OutOfMemoryException Then
                            GC.Collect()
                        End If
                    End Try
                End If

                xAppViewer.SaveImageFile(inThreadParam.UserId, xAppViewer.UploadOptions.ModelName, mySAPModelPath)
            Else
                ' The options dialog was not confirmed or failed to open.
                tMsg.AddMessage(xMessages.UserCanceled, eMessageType.UserActionCrical)
                Return tMsg
            End If

        Catch ex As cCancelProcessException
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage(xMessages.UserCanceled, eMessageType.CricalError)
            Throw ex
        Catch ex As RemotingException
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            ' The caller gets the connection-failure message; the detail is in the log.
            Throw New RemotingException(xMessages.FailedToConnectSAP2000)
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage(xMessages.ErrorWhileProcessing, eMessageType.CricalError)
            Throw ex
        Finally
            If xAppViewer.ProgressBar IsNot Nothing Then
                xAppViewer.ProgressBar.Close()
                xAppViewer.ProgressBar = Nothing
            End If
            ' Units are restored before the closing thread clears SapModel.
            If SapModel IsNot Nothing Then SapModel.SetPresentUnits(InUnits)
            ' SAP2000 is closed on its own thread, so returning does not wait for ApplicationExit.
            ' That thread clears SapModel and SAPObject, so one instance serves one run.
            Dim closeThread As New Thread(AddressOf ThreadToCloseSAP)
            closeThread.Start()
        End Try

        Return tMsg
    End Function

    ''' <summary>
    ''' Reads geometry in a fixed order and saves it once at the end: grids and materials, joints,
    ''' frames, then areas and solids, which look up their corner joints in myModelPoints. Grid and
    ''' material problems are only warnings; a critical error stops before anything is saved.
    ''' </summary>
    Private Sub ExtractSAPModel(ByVal InParam As cLaunchParam)
        Try
            xAppViewer.Logger.WriteLog(xMessages.ExtractingGeometry, eLogType.Info, True, True)
            Try
                If xAppViewer.UploadOptions.Grids Then
                    xAppViewer.ProgressBar.Add(eGeometry.GRIDS)
                    ExtractGridSystems()
                End If
            Catch ex As Exception
                xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                tMsg.AddMessage(xMessages.FailedToExtractGrid, eMessageType.Warning)
            End Try

            ExtractMaterial()

            xAppViewer.ProgressBar.Remove(eGeometry.GRIDS, tMsg.FinalOutCome.MsgType)
            If tMsg.FinalOutCome.MsgType = eMessageType.CricalError Then Exit Sub

            xAppViewer.ProgressBar.Add(eGeometry.Joints)
            ExtractPoints()
            xAppViewer.ProgressBar.Remove(eGeometry.Joints, eMessageType.OK)
            If tMsg.FinalOutCome.MsgType = eMessageType.CricalError Then Exit Sub

            xAppViewer.ProgressBar.Add(eGeometry.FRAMES)
            ExtractFrames()
            xAppViewer.ProgressBar.Remove(eGeometry.FRAMES, eMessageType.OK)
            If tMsg.FinalOutCome.MsgType = eMessageType.CricalError Then Exit Sub

            If xAppViewer.UploadOptions.AreaObjects Then
                xAppViewer.ProgressBar.Add(eGeometry.AREAOBJECTS)
                ExtractAreaObjects()
                xAppViewer.ProgressBar.Remove(eGeometry.AREAOBJECTS, eMessageType.OK)

                ExtractSolids()
                xAppViewer.ProgressBar.Remove(eGeometry.Solids, eMessageType.OK)
            End If

            xAppViewer.Logger.WriteLog(xMessages.ModelExtractionComplete, eLogType.Info, True, True)
            xAppViewer.Logger.WriteLog(xMessages.SavingModelGeometry, eLogType.Info, True, False)
            ' Saved under the upload model name, the same key the results use.
            BLogic.SaveETABSModel(InParam.UserId, xAppViewer.UploadOptions.ModelName, myModal)

        Catch ex As cCancelProcessException
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            Throw ex
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            Throw ex
        End Try
    End Sub
#End Region

#Region "Geometry"
    ''' <summary>
    ''' Adds the cylindrical and cartesian coordinate systems to myModal.GridSystems. A failed
    ''' name list is a warning; systems of other types are passed over.
    ''' </summary>
    Private Sub ExtractGridSystems()
        Dim myGridSysCount As Integer = 0
        Dim myGridSysNames() As String = Nothing

        If SapModel.CoordSys.GetNameList(myGridSysCount, myGridSysNames) <> 0 Then
            tMsg.AddMessage(xMessages.FailedToExtractGrid, eMessageType.Warning)
            Exit Sub
        End If

        For Ind As Integer = 0 To myGridSysCount - 1
            Dim csType As String = String.Empty
            If SapModel.CoordSys.GetCoordSysType(myGridSysNames(Ind), csType) = 1 Then Continue For

            Dim x As Double = 0, y As Double = 0, z As Double = 0
            Dim rx As Double = 0, ry As Double = 0, rz As Double = 0
            Dim count1 As Integer = 0, count2 As Integer = 0, count3 As Integer = 0
            Dim name1() As String = Nothing, name2() As String = Nothing, name3() As String = Nothing
            Dim coord1() As Double = Nothing, coord2() As Double = Nothing, coord3() As Double = Nothing
            Dim id1() As String = Nothing, id2() As String = Nothing, id3() As String = Nothing
            Dim active1() As Boolean = Nothing, active2() As Boolean = Nothing, active3() As Boolean = Nothing
            Dim bubble1() As String = Nothing, bubble2() As String = Nothing, bubble3() As String = Nothing
            Dim display1() As Integer = Nothing, display2() As Integer = Nothing, display3() As Integer = Nothing

            Select Case csType
                Case "Cylindrical"
                    ' Radial lines go to XGrd, circular lines to YGrd and Z lines to ZGrd.
                    If SapModel.CoordSys.GetCoordSysCylindrical(myGridSysNames(Ind), x, y, z, rz, ry, rx, count1, count2, count3, name1, name2, name3, coord1, coord2, coord3,
                                                                id1, id2, id3, active1, active2, active3, bubble1, bubble2, bubble3, display1, display2, display3) = 0 Then
                        myModal.GridSystems.Add(New cGridSystem With {
                            .Name = myGridSysNames(Ind),
                            .X = x, .Y = y, .Z = z,
                            .Rx = rx, .Ry = ry, .Rz = rz,
                            .XGrd = ToGridLines(count1, name1, coord1, active1, bubble1),
                            .YGrd = ToGridLines(count2, name2, coord2, active2, bubble2),
                            .ZGrd = ToGridLines(count3, name3, coord3, active3, bubble3),
                            .GridType = eGridSystemType.Cylindrical})
                    End If

                Case "Cartesian"
                    If SapModel.CoordSys.GetCoordSys_2(myGridSysNames(Ind), x, y, z, rz, ry, rx, count1, count2, count3, name1, name2, name3, coord1, coord2, coord3,
                                                       id1, id2, id3, active1, active2, active3, bubble1, bubble2, bubble3, display1, display2, display3) = 0 Then
                        myModal.GridSystems.Add(New cGridSystem With {
                            .Name = myGridSysNames(Ind),
                            .X = x, .Y = y, .Z = z,
                            .Rx = rx, .Ry = ry, .Rz = rz,
                            .GridType = eGridSystemType.Cartesian,
                            .XGrd = ToGridLines(count1, name1, coord1, active1, bubble1),
                            .YGrd = ToGridLines(count2, name2, coord2, active2, bubble2),
                            .ZGrd = ToGridLines(count3, name3, coord3, active3, bubble3)})
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' One cGridLine per line of one direction, in the order the OAPI lists them.
    ''' </summary>
    Private Function ToGridLines(inCount As Integer, inNames() As String, inCoords() As Double, inActive() As Boolean, inBubbles() As String) As List(Of cGridLine)
        Dim lines As New List(Of cGridLine)
        For i As Integer = 0 To inCount - 1
            lines.Add(New cGridLine(inNames(i), inCoords(i), inActive(i), inBubbles(i)))
        Next
        Return lines
    End Function

    ''' <summary>
    ''' Fills myModelPoints keyed by joint name. Restrained joints keep their restraint flags and
    ''' get coordinates rounded to 5 places. A failed name list is a critical error.
    ''' </summary>
    Private Sub ExtractPoints()
        Dim myPointCount As Integer = 0
        Dim myPointNames() As String = Nothing

        xAppViewer.Logger.WriteLog(xMessages.ExtractingPoints, eLogType.Info, True, True)

        If SapModel.PointObj.GetNameList(myPointCount, myPointNames) <> 0 Then
            tMsg.AddMessage(xMessages.FailedToExtractPoints, eMessageType.CricalError)
            Exit Sub
        End If

        xAppViewer.Logger.WriteLog($"{xMessages.TotalPoints}={myPointCount}", eLogType.Info, True, False)
        For Ind As Integer = 0 To myPointCount - 1
            xAppViewer.Logger.WriteLog(String.Format("{0} out of {1} joints extracted.", Ind, myPointCount), eLogType.Info, True, False)
            Dim myRestraintVal() As Boolean = Nothing
            Dim pName As String = myPointNames(Ind)
            Dim pX As Double = 0, pY As Double = 0, pZ As Double = 0

            SapModel.PointObj.GetCoordCartesian(pName, pX, pY, pZ)
            SapModel.PointObj.GetRestraint(pName, myRestraintVal)

            Dim mPoint As cPoint
            If myRestraintVal IsNot Nothing AndAlso myRestraintVal.Contains(True) Then
                mPoint = New cPoint(pName, cCommon.FormatValue(pX, 5), cCommon.FormatValue(pY, 5), cCommon.FormatValue(pZ, 5), myRestraintVal)
                mPoint.Restraint = True
            Else
                mPoint = New cPoint(pName, pX, pY, pZ)
                mPoint.Restraint = False
            End If

            ' Add throws on a repeated joint name, which ends the extraction.
            myModelPoints.Add(pName, mPoint)

            If xAppViewer.ProgressBar.Cancel Then
                Throw New cCancelProcessException
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds one cFrameObject per frame that has a section; FrameSections holds each section once
    ''' and frames refer to it by index. Any error other than cancellation is critical.
    ''' </summary>
    Private Sub ExtractFrames()
        Dim myFrameCount As Integer = 0
        Dim myFrames() As String = Nothing

        Try
            xAppViewer.Logger.WriteLog(xMessages.ExtractingFrames, eLogType.Info, True, True)

            SapModel.FrameObj.GetNameList(myFrameCount, myFrames)
            For Ind As Integer = 0 To myFrameCount - 1
                xAppViewer.Logger.WriteLog(String.Format("{0} out of {1} frames extracted.", Ind, myFrameCount), eLogType.Info, True, False)

                Dim FrameName As String = myFrames(Ind).Trim
                Dim Point1 As String = String.Empty, Point2 As String = String.Empty
                Dim X1 As Double = 0, Y1 As Double = 0, Z1 As Double = 0
                Dim X2 As Double = 0, Y2 As Double = 0, Z2 As Double = 0
                Dim CardinalPoint As Integer = 0
                Dim Mirror2 As Boolean = False
                Dim StiffTransform As Boolean = False
                Dim Offset1() As Double = New Double(3) {}
                Dim Offset2() As Double = New Double(3) {}
                Dim OffsetCSys As String = "Global"
                Dim SectionName As String = String.Empty
                Dim AutoSelect As String = String.Empty
                Dim Orient As Double = 0
                Dim Advanced As Boolean = False

                SapModel.FrameObj.GetPoints(FrameName, Point1, Point2)
                SapModel.PointObj.GetCoordCartesian(Point1, X1, Y1, Z1)
                SapModel.PointObj.GetCoordCartesian(Point2, X2, Y2, Z2)
                SapModel.FrameObj.GetInsertionPoint(FrameName, CardinalPoint, Mirror2, StiffTransform, Offset1, Offset2, OffsetCSys)
                SapModel.FrameObj.GetSection(FrameName, SectionName, AutoSelect)
                SapModel.FrameObj.GetLocalAxes(FrameName, Orient, Advanced)

                ' Frames without a section are left out, so they get no force results either.
                If SectionName <> "None" AndAlso Not String.IsNullOrEmpty(SectionName) Then
                    Dim SectionId As Integer = 0
                    Dim mySection As cPropFrameXS = myModal.FrameSections.Find(Function(g) g.N = SectionName)
                    If mySection Is Nothing Then
                        myModal.FrameSections.Add(GetFrameSection(SectionName))
                        SectionId = myModal.FrameSections.Count - 1
                    Else
                        SectionId = myModal.FrameSections.IndexOf(mySection)
                    End If

                    Dim myFrame As New cFrameObject(FrameName, SectionId.ToString, New cPoint(Point1, X1, Y1, Z1), New cPoint(Point2, X2, Y2, Z2), Orient)
                    myFrame.SetInsertionPoints(Offset1, Offset2, CardinalPoint)
                    myModal.Frames.Add(myFrame)

                    If xAppViewer.ProgressBar.Cancel Then
                        Throw New cCancelProcessException
                    End If
                End If
            Next
        Catch ex1 As cCancelProcessException
            Throw ex1
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage($"{xMessages.FailedExtractingFrames} {ex.Message}", eMessageType.CricalError)
        End Try
    End Sub

    ''' <summary>
    ''' Reads shell, plane and asolid properties into PropAreas, then area objects into Slabs with
    ''' their corner joints from myModelPoints. Failures here are warnings.
    ''' </summary>
    Private Sub ExtractAreaObjects()
        Dim myNumberNames As Integer = 0
        Dim myAreaNames() As String = Nothing

        myModal.PropAreas = New List(Of cPropArea)
        If SapModel.PropArea.GetNameList(myNumberNames, myAreaNames) <> 0 Then
            tMsg.AddMessage(xMessages.FailedExtractingArea, eMessageType.Warning)
            Exit Sub
        End If

        xAppViewer.Logger.WriteLog(xMessages.ExtractingAreaObject, eLogType.Info, True, True)
        For i As Integer = 0 To myNumberNames - 1
            Dim myObj As New cPropArea
            Dim myAreaTyp As Integer = -1
            Dim MatProp As String = String.Empty
            Dim MatAngle As Double = 0
            Dim Thickness As Double = 0
            Dim Color As Integer = 0
            Dim Notes As String = String.Empty
            Dim GUID As String = String.Empty
            Dim Incompatible As Boolean = False
            myObj.N = myAreaNames(i)
            SapModel.PropArea.GetTypeOAPI(myAreaNames(i), myAreaTyp)

            ' Area property types other than these three are not added to PropAreas.
            Select Case myAreaTyp
                Case 1 ' Shell
                    Dim ShellType As Integer = 0
                    Dim DrillingDOF As Boolean = False
                    Dim BendThick As Double = 0
                    Dim LayerCount As Integer = 0
                    Dim LayerNames() As String = Nothing
                    Dim LayerDist() As Double = Nothing
                    Dim LayerThickness() As Double = Nothing
                    Dim LayerType() As Integer = Nothing
                    Dim LayerIntPoints() As Integer = Nothing
                    Dim LayerMaterial() As String = Nothing
                    Dim LayerAngle() As Double = Nothing
                    Dim S11Type() As Integer = Nothing
                    Dim S22Type() As Integer = Nothing
                    Dim S12Type() As Integer = Nothing
                    SapModel.PropArea.GetShell_1(myAreaNames(i), ShellType, DrillingDOF, MatProp, MatAngle, Thickness, BendThick, Color, Notes, GUID)
                    ' A layered shell stores its thickest single layer, as SAPHandler does.
                    If SapModel.PropArea.GetShellLayer_1(myAreaNames(i), LayerCount, LayerNames, LayerDist, LayerThickness, LayerType, LayerIntPoints, LayerMaterial, LayerAngle, S11Type, S22Type, S12Type) = 0 Then
                        Thickness = LayerThickness.Max
                    End If
                    myObj.Typ = "1"
                    myObj.T = Thickness
                    myObj.B = BendThick
                    myModal.PropAreas.Add(myObj)
                Case 2 ' Plane
                    Dim PlaneType As Integer = 0
                    SapModel.PropArea.GetPlane(myAreaNames(i), PlaneType, MatProp, MatAngle, Thickness, Incompatible, Color, Notes, GUID)
                    myObj.Typ = "2"
                    myObj.T = Thickness
                    myModal.PropAreas.Add(myObj)
                Case 3 ' Asolid
                    Dim Arc As Double = 0
                    Dim CSys As String = String.Empty
                    SapModel.PropArea.GetAsolid(myAreaNames(i), MatProp, MatAngle, Arc, Incompatible, CSys, Color, Notes, GUID)
                    ' Asolid entries store the arc angle in A and no thickness.
                    myObj.Typ = "3"
                    myObj.A = Arc
                    myModal.PropAreas.Add(myObj)
            End Select
            If xAppViewer.ProgressBar.Cancel Then
                Throw New cCancelProcessException
            End If
        Next

        myModal.Slabs = New List(Of cSlab)
        If SapModel.AreaObj.GetNameList(myNumberNames, myAreaNames) <> 0 Then
            tMsg.AddMessage(xMessages.FailedExtractingArea, eMessageType.Warning)
            Exit Sub
        End If

        xAppViewer.Logger.WriteLog($"{xMessages.TotalAreasObjects}={myNumberNames}", eLogType.Info, True, False)
        For ind As Integer = 0 To myNumberNames - 1
            xAppViewer.Logger.WriteLog(String.Format("{0} out of {1} shells extracted.", ind, myNumberNames), eLogType.Info, True, False)
            Dim myPointCount As Integer = 0
            Dim myPointNames() As String = Nothing
            Dim PropName As String = String.Empty
            Dim mySlab As New cSlab
            mySlab.N = myAreaNames(ind)

            ' An area whose points cannot be read is skipped without a message.
            If SapModel.AreaObj.GetPoints(myAreaNames(ind), myPointCount, myPointNames) = 0 Then
                SapModel.AreaObj.GetProperty(myAreaNames(ind), PropName)
                mySlab.PN = PropName
                For Count As Integer = 0 To myPointCount - 1
                    ' Throws KeyNotFoundException for a corner joint ExtractPoints did not read.
                    mySlab.PT.Add(myModelPoints(myPointNames(Count)))
                Next
                myModal.Slabs.Add(mySlab)
            End If

            If xAppViewer.ProgressBar.Cancel Then
                Throw New cCancelProcessException
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the Solids progress entry only when the model has solids. Corner joints come from
    ''' myModelPoints, as for slabs.
    ''' </summary>
    Private Sub ExtractSolids()
        Dim myNumberNames As Integer = 0
        Dim mySolidNames() As String = Nothing

        myModal.Solids = New List(Of cSolid)

        If SapModel.SolidObj.GetNameList(myNumberNames, mySolidNames) = 0 AndAlso myNumberNames > 0 Then
            xAppViewer.ProgressBar.Add(eGeometry.Solids)
            xAppViewer.Logger.WriteLog(xMessages.ExtractingSolids, eLogType.Info, True, True)
            xAppViewer.Logger.WriteLog($"{xMessages.TotalSolids}={myNumberNames}", eLogType.Info, True, False)

            For ind As Integer = 0 To myNumberNames - 1
                xAppViewer.Logger.WriteLog(String.Format("{0} out of {1} solids extracted.", ind, myNumberNames), eLogType.Info, True, False)
                Dim myPointNames(7) As String
                If SapModel.SolidObj.GetPoints(mySolidNames(ind), myPointNames) = 0 Then
                    Dim mySolid As New cSolid
                    mySolid.N = mySolidNames(ind)
                    For Each pointName As String In myPointNames
                        mySolid.PT.Add(myModelPoints(pointName))
                    Next
                    myModal.Solids.Add(mySolid)
                End If

                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Keeps only materials for which all three property calls succeed. An exception gives only a
    ''' warning and keeps the materials read so far.
    ''' </summary>
    Private Sub ExtractMaterial()
        Dim count As Integer = 0
        Dim name() As String = Nothing
        Dim E As Double = 0, U As Double = 0, A As Double = 0, G As Double = 0
        Dim W As Double = 0, M As Double = 0
        Dim PropType As eMatType = eMatType.Steel
        Dim SymType As Integer = 0

        myModal.Materials = New List(Of cMaterial)
        Try
            If SapModel.PropMaterial.GetNameList(count, name) = 0 Then
                For i As Integer = 0 To count - 1
                    If SapModel.PropMaterial.GetMPIsotropic(name(i), E, U, A, G) = 0 _
                        AndAlso SapModel.PropMaterial.GetWeightAndMass(name(i), W, M) = 0 _
                        AndAlso SapModel.PropMaterial.GetTypeOAPI(name(i), PropType, SymType) = 0 Then
                        myModal.Materials.Add(New cMaterial(name(i), PropType.ToString, E, U, A, G, W, M))
                    End If
                Next
            End If
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage("Failed to extract material data.", eMessageType.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the cross-section record for one section name. T3 is the depth (H) and T2 the width
    ''' (BF). Unsupported types become NotAvailable with a warning.
    ''' </summary>
    Private Function GetFrameSection(inSectionName As String) As cPropFrameXS
        Dim FileName As String = String.Empty
        Dim MatProp As String = String.Empty
        Dim T3 As Double = 0, T2 As Double = 0, TF As Double = 0, TW As Double = 0
        Dim T2b As Double = 0, TFb As Double = 0
        Dim Color As Integer = 0
        Dim Notes As String = String.Empty
        Dim GUID As String = String.Empty
        Dim SecType As eFramePropType
        Dim frameSection As New cPropFrameXS

        SapModel.PropFrame.GetTypeOAPI(inSectionName, SecType)
        Select Case SecType
            Case eFramePropType.Rectangular
                SapModel.PropFrame.GetRectangle(inSectionName, FileName, MatProp, T3, T2, Color, Notes, GUID)
                frameSection.ST = eSectionTypes.Rectangular
            Case eFramePropType.Circle
                SapModel.PropFrame.GetCircle(inSectionName, FileName, MatProp, T3, Color, Notes, GUID)
                frameSection.ST = eSectionTypes.Circle
            Case eFramePropType.Pipe
                ' T3 is the outside diameter and TW the wall thickness.
                SapModel.PropFrame.GetPipe(inSectionName, FileName, MatProp, T3, TW, Color, Notes, GUID)
                frameSection.ST = eSectionTypes.Pipe
            Case eFramePropType.I
                SapModel.PropFrame.GetISection(inSectionName, FileName, MatProp, T3, T2, TF, TW, T2b, TFb, Color, Notes, GUID)
                frameSection.ST = eSectionTypes.I
            Case eFramePropType.Channel
                SapModel.PropFrame.GetChannel(inSectionName, FileName, MatProp, T3, T2, TF, TW, Color, Notes, GUID)
                frameSection.ST = eSectionTypes.Channel
            Case eFramePropType.T
                SapModel.PropFrame.GetTee(inSectionName, FileName, MatProp, T3, T2, TF, TW, Color, Notes, GUID)
                frameSection.ST = eSectionTypes.T
            Case eFramePropType.Angle
                SapModel.PropFrame.GetAngle(inSectionName, FileName, MatProp, T3, T2, TF, TW, Color, Notes, GUID)
                frameSection.ST = eSectionTypes.Angle
            Case eFramePropType.Box
                SapModel.PropFrame.GetTube(inSectionName, FileName, MatProp, T3, T2, TF, TW, Color, Notes, GUID)
                frameSection.ST = eSectionTypes.Box
            Case CType(0, eFramePropType), eFramePropType.Variable
                frameSection.ST = eSectionTypes.Variable
            Case Else
                frameSection.ST = eSectionTypes.NotAvailable
                Dim msg As String = String.Format("Frame section of type {0} will appear as rectangular section.", SecType.ToString)
                tMsg.AddMessage(msg, eMessageType.Warning)
                xAppViewer.WriteLog(msg)
        End Select

        ' Only the dimensions the section's shape has are set; the others keep their defaults.
        If frameSection.ST <> eSectionTypes.Variable AndAlso frameSection.ST <> eSectionTypes.NotAvailable Then
            frameSection.H = T3
            frameSection.Mat = MatProp
            Select Case frameSection.ST
                Case eSectionTypes.Rectangular
                    frameSection.BF = T2
                Case eSectionTypes.Pipe
                    frameSection.TW = TW
                Case eSectionTypes.I, eSectionTypes.Channel, eSectionTypes.T, eSectionTypes.Angle, eSectionTypes.Box
                    frameSection.BF = T2
                    frameSection.TF = TF
                    frameSection.TW = TW
            End Select
        End If

        ' Set on every branch, so ExtractFrames finds the section again by name.
        frameSection.N = inSectionName
        Return frameSection
    End Function
#End Region

#Region "Results Processing"
    ''' <summary>
    ''' For each selected linear static or modal case, selects only that case for output and writes
    ''' its frame forces and joint displacements or mode shapes. The case list is saved before and
    ''' after, the second time with the modes of the modal cases.
    ''' </summary>
    Private Sub GetAnalysisResults(inThreadParam As Object)
        Dim InParam As cLaunchParam = inThreadParam
        Try
            Application.DoEvents()
            If SapModel IsNot Nothing Then
                xAppViewer.Logger.WriteLog(xMessages.StartResultExtraction, eLogType.Info, True, False)
                SapModel.Results.Setup.DeselectAllCasesAndCombosForOutput()

                Dim myLoadCases As New List(Of cLoadCase)
                For Each myLoadCaseName As String In xAppViewer.UploadOptions.SelectedLoadCases
                    Dim myLoadCaseType As eLoadCaseType = 0
                    If GetCaseType(myLoadCaseName, myLoadCaseType) AndAlso (myLoadCaseType = eLoadCaseType.LinearStatic Or myLoadCaseType = eLoadCaseType.Modal) Then
                        myLoadCases.Add(New cLoadCase With {.Name = myLoadCaseName, .LoadCaseType = myLoadCaseType.ToString})
                    End If
                Next
                BLogic.SaveLoadCases(InParam.UserId, InParam.ModelId, myLoadCases)

                For Each myLoadCaseName As String In xAppViewer.UploadOptions.SelectedLoadCases
                    ' Names beginning with "~" are never offered by GetUploadSetting.
                    If myLoadCaseName.StartsWith("~") Then Continue For

                    Dim myLoadCaseType As eLoadCaseType = 0
                    Dim myLoadPatternType As eLoadPatternType = 0
                    Dim mySubType As Integer = 0
                    Dim myDesignTypeOption As Integer = 0
                    Dim myAuto As Integer = 0
                    SapModel.Results.Setup.DeselectAllCasesAndCombosForOutput()
                    ' The load type is the case's design type unless a load pattern of the same
                    ' name gives its own.
                    SapModel.LoadCases.GetTypeOAPI_1(myLoadCaseName, myLoadCaseType, mySubType, myLoadPatternType, myDesignTypeOption, myAuto)
                    SapModel.LoadPatterns.GetLoadType(myLoadCaseName, myLoadPatternType)
                    ' Only this case is selected, so every results call returns rows for it alone.
                    SapModel.Results.Setup.SetCaseSelectedForOutput(myLoadCaseName, True)

                    If myLoadCaseType <> eLoadCaseType.LinearStatic And myLoadCaseType <> eLoadCaseType.Modal Then Continue For

                    xAppViewer.Logger.WriteLog($"{xMessages.ExtractResultForLoadCase} {myLoadCaseName}...", eLogType.Info, True, False)
                    Try
                        ' Modal cases produce mode shapes only, never frame forces.
                        If xAppViewer.UploadOptions.FrameForces AndAlso myLoadCaseType <> eLoadCaseType.Modal Then
                            SaveFrameForces(InParam, myLoadCaseName)
                        End If
                    Catch ex As Exception When Not TypeOf ex Is cCancelProcessException
                        xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                        tMsg.AddMessage($"Failed to extract frame forces for load case {myLoadCaseName}.", eMessageType.Warning)
                        If TypeOf ex Is OutOfMemoryException Then
                            GC.Collect()
                        End If
                    End Try

                    If xAppViewer.UploadOptions.JointDisplacement Then
                        Try
                            If myLoadCaseType <> eLoadCaseType.Modal Then
                                SaveJointDisplacement(InParam, myLoadCaseName, myLoadPatternType)
                            Else
                                SaveJointDisplacementForModal(InParam, myLoadCases.Find(Function(L) L.Name.Equals(myLoadCaseName)), myLoadPatternType)
                            End If
                        Catch ex As Exception When Not TypeOf ex Is cCancelProcessException
                            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
                            tMsg.AddMessage($"Failed to extract joint displacements for load case {myLoadCaseName}.", eMessageType.Warning)
                            If TypeOf ex Is OutOfMemoryException Then
                                GC.Collect()
                            End If
                        End Try
                    End If
                Next
                ' Saved again so that the modes filled in by SaveJointDisplacementForModal are
                ' written out.
                BLogic.SaveLoadCases(InParam.UserId, InParam.ModelId, myLoadCases)
            End If

            xAppViewer.Logger.WriteLog(xMessages.ResultExtractionCompleted, eLogType.Info, True, False)
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            xAppViewer.Logger.WriteLog(xMessages.FailedExtractingResults & "||" & ex.Message, eLogType.Fatal, True, False)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' True when the name is a load case; outCaseType is then its type.
    ''' </summary>
    Private Function GetCaseType(inName As String, ByRef outCaseType As eLoadCaseType) As Boolean
        Dim SubType As Integer = 0
        Dim DesignType As eLoadPatternType = Nothing
        Dim DesignTypeOption As Integer = 0
        Dim Auto As Integer = 0
        Return SapModel.LoadCases.GetTypeOAPI_1(inName, outCaseType, SubType, DesignType, DesignTypeOption, Auto) = 0
    End Function

    ''' <summary>
    ''' Writes six result files for one case, one per force component. Each row is one station of
    ''' one frame: stations and values rounded to 3 places, torsion unrounded.
    ''' </summary>
    Private Sub SaveFrameForces(ByVal InParam As cLaunchParam, inLoadCase As String)
        Dim myDir As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase)
        Dim AxialForce As New cResultFile(Of cFrameResult)(myDir & "AxialForces.txt")
        Dim Torsion As New cResultFile(Of cFrameResult)(myDir & "Torsion.txt")
        Dim Shear2 As New cResultFile(Of cFrameResult)(myDir & "Shear2.txt")
        Dim Shear3 As New cResultFile(Of cFrameResult)(myDir & "Shear3.txt")
        Dim Moment2 As New cResultFile(Of cFrameResult)(myDir & "Moment2.txt")
        Dim Moment3 As New cResultFile(Of cFrameResult)(myDir & "Moment3.txt")

        For Each myFrame As cFrameObject In myModal.Frames
            Dim myCount As Integer = 0
            Dim myObj() As String = Nothing
            Dim myStation() As Double = Nothing
            Dim myElm() As String = Nothing
            Dim myElmStation() As Double = Nothing
            Dim myCases() As String = Nothing
            Dim myStepType() As String = Nothing
            Dim myStepNum() As Double = Nothing
            Dim myP() As Double = Nothing, myV2() As Double = Nothing, myV3() As Double = Nothing
            Dim myT() As Double = Nothing, myM2() As Double = Nothing, myM3() As Double = Nothing

            SapModel.Results.FrameForce(myFrame.N, eItemTypeElm.ObjectElm, myCount, myObj, myStation, myElm, myElmStation, myCases, myStepType, myStepNum, myP, myV2, myV3, myT, myM2, myM3)
            For cnt As Integer = 0 To myCount - 1
                Dim name As String = myObj(cnt)
                Dim station As Double = Math.Round(myStation(cnt), 3)
                Dim stepNum As Double = myStepNum(cnt)
                Dim stepType As String = myStepType(cnt)
                AxialForce.Add(New cFrameResult With {.FrameName = name, .Value = Math.Round(myP(cnt), 3), .Station = station, .StepNum = stepNum, .StepType = stepType})
                Torsion.Add(New cFrameResult With {.FrameName = name, .Value = myT(cnt), .Station = station, .StepNum = stepNum, .StepType = stepType})
                Shear2.Add(New cFrameResult With {.FrameName = name, .Value = Math.Round(myV2(cnt), 3), .Station = station, .StepNum = stepNum, .StepType = stepType})
                Shear3.Add(New cFrameResult With {.FrameName = name, .Value = Math.Round(myV3(cnt), 3), .Station = station, .StepNum = stepNum, .StepType = stepType})
                Moment2.Add(New cFrameResult With {.FrameName = name, .Value = Math.Round(myM2(cnt), 3), .Station = station, .StepNum = stepNum, .StepType = stepType})
                Moment3.Add(New cFrameResult With {.FrameName = name, .Value = Math.Round(myM3(cnt), 3), .Station = station, .StepNum = stepNum, .StepType = stepType})

                ' DoEvents lets the progress form register a Cancel click.
                Application.DoEvents()
                If xAppViewer.ProgressBar.Cancel Then
                    Throw New cCancelProcessException
                End If
            Next
        Next

        ' Force files are compressed with the extension "", displacements with ".txt".
        For Each resultFile In {AxialForce, Torsion, Shear2, Shear3, Moment2, Moment3}
            resultFile.Close("")
        Next
    End Sub

    ''' <summary>
    ''' Writes the joint displacements of one static case to JointDisplacement.txt. Only rows with
    ''' step number 12 or less are written, values rounded to 5 places.
    ''' </summary>
    Private Sub SaveJointDisplacement(ByVal InParam As cLaunchParam, inLoadCase As String, inLoadPatternType As eLoadPatternType)
        Dim myFile As New cResultFile(Of cJointDisplacement)(cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase) & "JointDisplacement.txt")

        ' Resets the mode range that SaveJointDisplacementForModal may have left on one mode.
        SapModel.Results.Setup.SetOptionModeShape(0, 0, True)
        WriteJointDisplacements(myFile, inLoadPatternType, Nothing)
        myFile.Close(".txt")
    End Sub

    ''' <summary>
    ''' Writes one file per mode of a modal case, ModeShapes\1.txt to at most ModeShapes\12.txt,
    ''' each row carrying its mode's period. The mode numbers are added to the case's Modes.
    ''' </summary>
    Private Sub SaveJointDisplacementForModal(ByVal InParam As cLaunchParam, inLoadCase As cLoadCase, inLoadPatternType As eLoadPatternType)
        ' ModalPeriod lists every mode of the modal cases selected for output, in mode order.
        Dim Modes As List(Of cModeShape) = GetNaturalPeriod().FindAll(Function(M) M.LoadCase.Equals(inLoadCase.Name))
        Dim myDir As String = cResultsIO.GetModelResultlsDirForLoadCase(InParam.UserId, InParam.ModelId, inLoadCase.Name) & "ModeShapes\"
        If Not Directory.Exists(myDir) Then
            Directory.CreateDirectory(myDir)
        End If

        For cnt As Integer = 1 To Math.Min(Modes.Count, 12)
            Dim myFile As New cResultFile(Of cJointDisplacement)(myDir & cnt.ToString & ".txt")
            ' Limits the next JointDispl call to mode cnt.
            SapModel.Results.Setup.SetOptionModeShape(cnt, cnt, False)
            WriteJointDisplacements(myFile, inLoadPatternType, Modes(cnt - 1))
            myFile.Close(".txt")
            inLoadCase.Modes.Add(cnt.ToString)
        Next
    End Sub

    ''' <summary>
    ''' Adds the joint displacements of the selected case to a result file. With a mode, values are
    ''' scaled by 1e9 and rounded to one place and carry the mode's period; without, they are
    ''' rounded to 5 places.
    ''' </summary>
    Private Sub WriteJointDisplacements(inFile As cResultFile(Of cJointDisplacement), inLoadPatternType As eLoadPatternType, inMode As cModeShape)
        Dim NumberResults As Integer = 0
        Dim Obj() As String = Nothing
        Dim Elm() As String = Nothing
        Dim LoadCase() As String = Nothing
        Dim StepType() As String = Nothing
        Dim StepNum() As Double = Nothing
        Dim U1() As Double = Nothing, U2() As Double = Nothing, U3() As Double = Nothing
        Dim R1() As Double = Nothing, R2() As Double = Nothing, R3() As Double = Nothing
        Dim MaxStep As Integer = 12

        ' "ALL" with GroupElm asks for every joint, for the case selected for output.
        SapModel.Results.JointDispl("ALL", eItemTypeElm.GroupElm, NumberResults, Obj, Elm, LoadCase, StepType, StepNum, U1, U2, U3, R1, R2, R3)
        Dim scale As Func(Of Double, Double)
        If inMode Is Nothing Then
            scale = Function(v) cCommon.FormatValue(v, 5)
        Else
            scale = Function(v) Math.Round(v * Math.Pow(10, 9), 1)
        End If

        For i As Integer = 0 To NumberResults - 1
            If StepNum(i) > MaxStep Then Continue For
            Dim myRes As New cJointDisplacement With {.Obj = Obj(i), .Elm = Elm(i), .LoadCase = LoadCase(i), .LoadType = inLoadPatternType.ToString, .StepType = StepType(i), .StepNum = StepNum(i),
                .U1 = scale(U1(i)), .U2 = scale(U2(i)), .U3 = scale(U3(i)), .R1 = scale(R1(i)), .R2 = scale(R2(i)), .R3 = scale(R3(i))}
            If inMode IsNot Nothing Then
                myRes.Period = inMode.Period
            End If
            inFile.Add(myRes)

            If xAppViewer.ProgressBar.Cancel Then
                Throw New cCancelProcessException
            End If
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' One cModeShape per mode of every modal case selected for output; empty if the call fails.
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
        Dim Result As New List(Of cModeShape)

        If SapModel.Results.ModalPeriod(NumberResults, LoadCase, StepType, StepNum, Period, Frequency, CircFreq, EigenValue) = 0 Then
            For i As Integer = 0 To NumberResults - 1
                Result.Add(New cModeShape(LoadCase(i), StepType(i), StepNum(i), Period(i), Frequency(i), CircFreq(i), EigenValue(i)))
            Next
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Offers the finished linear static, buckling and modal cases in the options dialog, then
    ''' shows it. Returns True only when the user confirms.
    ''' </summary>
    Private Function GetUploadSetting() As Boolean
        Dim NumberCases As Integer = 0
        Dim CaseNames() As String = Nothing
        Dim CaseStatus() As Integer = Nothing

        ' Rebuilt on every call, so cases from an earlier model do not remain in the list.
        xAppViewer.UploadOptions.AvailableLoadCases = New List(Of cLoadCaseDetail)
        If SapModel.Analyze.GetCaseStatus(NumberCases, CaseNames, CaseStatus) <> 1 Then
            For cnt As Integer = 0 To NumberCases - 1
                ' Status 4: the case has finished running.
                Dim LoadCaseType As eLoadCaseType = 0
                If CaseStatus(cnt) = 4 AndAlso Not CaseNames(cnt).StartsWith("~") AndAlso GetCaseType(CaseNames(cnt), LoadCaseType) _
                    AndAlso (LoadCaseType = eLoadCaseType.LinearStatic Or LoadCaseType = eLoadCaseType.Buckling Or LoadCaseType = eLoadCaseType.Modal) Then
                    xAppViewer.UploadOptions.AvailableLoadCases.Add(New cLoadCaseDetail With {.Name = CaseNames(cnt), .RunStatus = True})
                End If
            Next
        End If

        Dim frmUploadOptions As New fUploadOptions
        Try
            Return frmUploadOptions.ShowDialog = DialogResult.OK
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
            tMsg.AddMessage(xMessages.OptionsError, eMessageType.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on its own thread after the extraction. A standalone SAP2000 is closed without saving;
    ''' in integrated mode it is left running. Errors are only logged.
    ''' </summary>
    Private Sub ThreadToCloseSAP()
        Try
            If SAPObject IsNot Nothing AndAlso xAppViewer.ApplicationMode <> eAppMode.INTEGRATED Then
                SAPObject.ApplicationExit(False)
            End If
        Catch ex As Exception
            xAppViewer.HandleException(ex.Message, ex, eExceptionActions.AddToLog, eExceptionLevels.None, Nothing, False)
        Finally
            SapModel = Nothing
            SAPObject = Nothing
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' One result file holding a JSON array, written in batches of 501 rows so memory stays
    ''' bounded, then compressed. An existing file of the same name is replaced.
    ''' </summary>
    Private Class cResultFile(Of T)
        Private ReadOnly mPath As String
        Private ReadOnly mRows As New List(Of T)
        Private mWritten As Boolean = False

        Public Sub New(inPath As String)
            mPath = inPath
            If File.Exists(mPath) Then
                File.Delete(mPath)
            End If
            My.Computer.FileSystem.WriteAllText(mPath, "[", True)
        End Sub

        Public Sub Add(inRow As T)
            mRows.Add(inRow)
            If mRows.Count > 500 Then
                Flush()
            End If
        End Sub

        ''' <summary>
        ''' Appends the pending rows without their brackets, after a comma when rows were written
        ''' before, so successive batches join into the one array.
        ''' </summary>
        Private Sub Flush()
            If mRows.Count = 0 Then Exit Sub
            Dim json As String = cCommon.ConvertToJson(mRows).Replace("[", "").Replace("]", "")
            My.Computer.FileSystem.WriteAllText(mPath, If(mWritten, ",", "") & json, True)
            mWritten = True
            mRows.Clear()
        End Sub

        Public Sub Close(inExtension As String)
            Flush()
            My.Computer.FileSystem.WriteAllText(mPath, "]", True)
            cResultsIO.CompressFile(mPath, True, inExtension)
        End Sub
    End Class
End Class
