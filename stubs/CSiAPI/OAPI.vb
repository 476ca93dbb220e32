' Stand-in for the CSI OAPI, the API that the host programs ETABS and SAP2000 give to other
' programs (the assemblies ETABSv1, ETABS2016, ETABSv17, SAP2000v1, SAP2000v19 and SAP2000v20).
' The hosts do not run here. This one source is built as each of those six assemblies, with the
' root namespace equal to the assembly name, and holds only the classes, enums and members that
' the program's handlers call, with the signatures they call them with.
'
' Nothing is analysed. Helper.CreateObject gives a cOAPI; ApplicationStart, ApplicationExit and
' SapModel.InitializeNewModel answer 0 (success); SapModel.File.OpenFile(path) reads a model file
' and every getter answers from what the file holds. Return codes are those of the real API:
' 0 success, 1 failure (unknown name, wrong kind of item, nothing open).
'
' MODEL FILE (.edb for ETABS, .sdb for SAP2000)
'   [optional preview header]  three 16-byte blocks, the first starting with "ETABS" or "SAP20"
'                              (the other two are free text), then an Int32 little-endian length
'                              N, then N image bytes (PNG). This is the layout the program reads
'                              the preview image from. OpenFile skips it.
'   JSON                       the model, UTF-8, read with JavaScriptSerializer. Every key is
'                              optional; lists default to empty.
'   {
'    "Units": "kN_m_C",                          eUnits name; values are in these units and are
'                                                 not converted: SetPresentUnits only stores the
'                                                 units that GetPresentUnits answers
'    "GridSystems": [{"Name","Type":"Cartesian"|"Cylindrical","X","Y","Z","RZ","RY","RX",
'                     "BubbleSize","Color","StoryRangeIsDefault"(true),"TopStory","BottomStory",
'                     "XLines":[{"Id","Ordinate","Visible"(true),"Bubble"("End")}],
'                     "YLines":[..],"ZLines":[..],      cylindrical: X = radial (R) lines,
'                                                        Y = angular (T) lines, Z = Z lines
'                     "GeneralLines":[{"Id","X1","Y1","X2","Y2","Visible","Bubble"}]}],
'    "Stories": [{"Name","Elevation","IsMaster","SimilarTo","SpliceAbove","SpliceHeight"}],
'                                                 base first, then bottom to top; a story's
'                                                 height is its elevation less the one below
'    "Materials": [{"Name","Type":eMatType,"E","U","A","W","M"}]   isotropic; G = E/(2(1+U))
'    "FrameSections": [{"Name","Type":eFramePropType,"Material","FileName","T3","T2","Tf","Tw",
'                       "T2b","Tfb"(default T2, Tf),"TwF","TwT","TwC","IsTTBeam","Mirror2",
'                       "Mirror3","Color","Notes","GUID",
'                       "Props":[Area,As2,As3,Torsion,I22,I33,S22,S33,Z22,Z33,R22,R33],
'                       "Modifiers":[8 values, default 1]}]
'    "AreaProperties": [{"Name","Kind":"Slab"|"Wall"|"Deck"|"Shell"|"Plane"|"Asolid",
'                        "Type":eSlabType|eWallPropType|eDeckType name, or the plane type number,
'                        "ShellType":eShellType,"Material","Thickness","Bending"(default
'                        Thickness),"Angle","Arc","Incompatible","DrillingDOF","CSys","Color",
'                        "Notes","GUID",
'                        "Layers":[{"Name","Dist","Thickness","Type","IntPoints","Material",
'                                   "Angle","S11Type","S22Type","S12Type"}]}]
'    "Joints": [{"Name","X","Y","Z","Restraint":[U1,U2,U3,R1,R2,R3]}]   global coordinates
'    "Frames": [{"Name","Section","Story","Point1","Point2","Angle","Advanced","CardinalPoint"(10),
'                "Offset1":[x,y,z],"Offset2":[x,y,z],"Mirror2","StiffTransform","AutoSelect"}]
'    "Areas":  [{"Name","Property","Points":[..],"DesignOrientation":eAreaDesignOrientation}]
'    "Solids": [{"Name","Points":[8 joint names]}]
'    "LoadPatterns": [{"Name","Type":eLoadPatternType}]
'    "LoadCases": [{"Name","Type":eLoadCaseType,"SubType","DesignType":eLoadPatternType,
'                   "DesignTypeOption","Auto","Status"}]   Status as GetCaseStatus answers it:
'                                                 1 not run, 2 could not start, 3 not finished,
'                                                 4 finished
'    "Combos": [{"Name"}]
'    "Loads": {"FrameDistributed":[{"Item","Pattern","Type","CSys","Dir","RD1","RD2","Dist1",
'                                   "Dist2","Val1","Val2"}],
'              "FramePoint":[{"Item","Pattern","Type","CSys","Dir","RD1","Dist1","Val1"}],
'              "FrameTemperature":[{"Item","Pattern","Type","Val1","PatternName"}],
'              "JointDispl":[{"Item","Pattern","LCStep","CSys","U":[6 values]}]}
'    "Results": {"JointDispl":[{"Case","Point","StepType","StepNum","U":[U1,U2,U3,R1,R2,R3]}],
'                "FrameForce":[{"Case","Frame","Station","StepType","StepNum",
'                               "F":[P,V2,V3,T,M2,M3]}],
'                "ModalPeriod":[{"Case","Mode","Period","UX","UY"}]}
'   }
'   Results rows of a modal case are its mode shapes: StepType "Mode", StepNum the mode number.
'   A combo's results are rows whose Case is the combo's name. The only group is "ALL" (every
'   object). Objects are not meshed: PointElm and AreaElm answer the PointObj and AreaObj data.

#Region "Enums"

Public Enum eUnits
    lb_in_F = 1
    lb_ft_F = 2
    kip_in_F = 3
    kip_ft_F = 4
    kN_mm_C = 5
    kN_m_C = 6
    kgf_mm_C = 7
    kgf_m_C = 8
    N_mm_C = 9
    N_m_C = 10
    Ton_mm_C = 11
    Ton_m_C = 12
    kN_cm_C = 13
    kgf_cm_C = 14
    N_cm_C = 15
    Ton_cm_C = 16
End Enum

Public Enum eItemType
    Objects = 0
    Group = 1
    SelectedObjects = 2
End Enum

Public Enum eItemTypeElm
    ObjectElm = 0
    Element = 1
    GroupElm = 2
    SelectionElm = 3
End Enum

''' <summary>
''' Return codes as the handlers name them. Every call answers 0 on success.
''' </summary>
Public Enum eReturnStatus
    SUCCESSFUL = 0
    FAILED = 1
End Enum

Public Enum eLoadCaseType
    LinearStatic = 1
    NonlinearStatic = 2
    Modal = 3
    ResponseSpectrum = 4
    LinearHistory = 5
    NonlinearHistory = 6
    LinearDynamic = 7
    NonlinearDynamic = 8
    MovingLoad = 9
    Buckling = 10
    SteadyState = 11
    PowerSpectralDensity = 12
    LinearStaticMultiStep = 13
    HyperStatic = 14
End Enum

Public Enum eLoadPatternType
    Dead = 1
    SuperDead = 2
    Live = 3
    ReduceLive = 4
    Quake = 5
    Wind = 6
    Snow = 7
    Other = 8
    Move = 9
    Temperature = 10
    Rooflive = 11
    Notional = 12
    PatternLive = 13
End Enum

Public Enum eFramePropType
    I = 1
    Channel = 2
    T = 3
    Angle = 4
    DblAngle = 5
    Box = 6
    Pipe = 7
    Rectangular = 8
    Circle = 9
    General = 10
    DbChannel = 11
    Auto = 12
    SD = 13
    Variable = 14
    Joist = 15
    Bridge = 16
    Concrete_L = 28
    ConcreteTee = 35
End Enum

Public Enum eMatType
    Steel = 1
    Concrete = 2
    NoDesign = 3
    Aluminum = 4
    ColdFormed = 5
    Rebar = 6
    Tendon = 7
    Masonry = 8
End Enum

Public Enum eDeckType
    Filled = 1
    Unfilled = 2
    SolidSlab = 3
End Enum

Public Enum eShellType
    ShellThin = 1
    ShellThick = 2
    Membrane = 3
    Layered = 6
End Enum

Public Enum eWallPropType
    Specified = 1
    AutoSelectList = 2
End Enum

Public Enum eSlabType
    Slab = 0
    Drop = 1
    Stiff_DO_NOT_USE = 2
    Ribbed = 3
    Waffle = 4
    Mat = 5
    Footing = 6
End Enum

Public Enum eAreaDesignOrientation
    Wall = 1
    Floor = 2
    Ramp_DO_NOT_USE = 3
    Null = 4
    Other = 5
End Enum

#End Region

#Region "Application"

''' <summary>
''' Starts the host program installed at a path. Here it makes the application object; the path is
''' only kept.
''' </summary>
Public Class Helper
    Public Function CreateObject(ByVal fullPath As String) As cOAPI
        Return New cOAPI(fullPath)
    End Function
End Class

''' <summary>
''' The host application. SapModel is the model it has open.
''' </summary>
Public Class cOAPI
    Private ReadOnly mPath As String
    Private mSapModel As New cSapModel

    Friend Sub New(ByVal inPath As String)
        mPath = inPath
    End Sub

    ''' <summary>
    ''' ETABS calls this without arguments, SAP2000 with units and visibility; both get 0.
    ''' </summary>
    Public Function ApplicationStart(Optional ByVal Units As eUnits = eUnits.kip_in_F, Optional ByVal Visible As Boolean = True, Optional ByVal FileName As String = "") As Integer
        mSapModel.InitializeNewModel(Units)
        If Not String.IsNullOrEmpty(FileName) Then Return mSapModel.File.OpenFile(FileName)
        Return 0
    End Function

    ''' <summary>
    ''' Closes the open model; nothing is saved.
    ''' </summary>
    Public Function ApplicationExit(ByVal FileSave As Boolean) As Integer
        mSapModel.Data = Nothing
        Return 0
    End Function

    Public ReadOnly Property SapModel As cSapModel
        Get
            Return mSapModel
        End Get
    End Property
End Class

''' <summary>
''' The open model. Data is Nothing after ApplicationExit, and every getter then answers 1.
''' </summary>
Public Class cSapModel
    Friend Data As New cModelData
    Private mUnits As eUnits = eUnits.kip_in_F

    Public ReadOnly Property File As cFile
    Public ReadOnly Property GridSys As cGridSys
    Public ReadOnly Property CoordSys As cCoordSys
    Public ReadOnly Property Story As cStory
    Public ReadOnly Property PointObj As cPointObj
    Public ReadOnly Property PointElm As cPointElm
    Public ReadOnly Property FrameObj As cFrameObj
    Public ReadOnly Property AreaObj As cAreaObj
    Public ReadOnly Property AreaElm As cAreaElm
    Public ReadOnly Property SolidObj As cSolidObj
    Public ReadOnly Property PropFrame As cPropFrame
    Public ReadOnly Property PropArea As cPropArea
    Public ReadOnly Property PropMaterial As cPropMaterial
    Public ReadOnly Property LoadPatterns As cLoadPatterns
    Public ReadOnly Property LoadCases As cLoadCases
    Public ReadOnly Property Analyze As cAnalyze
    Public ReadOnly Property Results As cAnalysisResults

    Friend Sub New()
        File = New cFile(Me)
        GridSys = New cGridSys(Me)
        CoordSys = New cCoordSys(Me)
        Story = New cStory(Me)
        PointObj = New cPointObj(Me)
        PointElm = New cPointElm(Me)
        FrameObj = New cFrameObj(Me)
        AreaObj = New cAreaObj(Me)
        AreaElm = New cAreaElm(Me)
        SolidObj = New cSolidObj(Me)
        PropFrame = New cPropFrame(Me)
        PropArea = New cPropArea(Me)
        PropMaterial = New cPropMaterial(Me)
        LoadPatterns = New cLoadPatterns(Me)
        LoadCases = New cLoadCases(Me)
        Analyze = New cAnalyze(Me)
        Results = New cAnalysisResults(Me)
    End Sub

    ''' <summary>
    ''' Starts a blank model in the given units.
    ''' </summary>
    Public Function InitializeNewModel(Optional ByVal Units As eUnits = eUnits.kip_in_F) As Integer
        Data = New cModelData
        mUnits = Units
        Results.Setup.Reset()
        Return 0
    End Function

    Public Function GetPresentUnits() As eUnits
        Return mUnits
    End Function

    Public Function SetPresentUnits(ByVal Units As eUnits) As Integer
        If Data Is Nothing Then Return 1
        mUnits = Units
        Return 0
    End Function

    ''' <summary>
    ''' Reads a model file as described at the top of this file. The present units become the
    ''' file's units.
    ''' </summary>
    Friend Function Load(ByVal inFileName As String) As Integer
        Try
            Dim bytes() As Byte = IO.File.ReadAllBytes(inFileName)
            Dim start As Integer = 0
            If bytes.Length >= 52 Then
                Dim tag As String = Text.Encoding.ASCII.GetString(bytes, 0, 5).ToUpperInvariant
                If tag = "ETABS" OrElse tag = "SAP20" Then
                    start = 52 + BitConverter.ToInt32(bytes, 48)
                End If
            End If
            Dim json As String = New Text.UTF8Encoding(False).GetString(bytes, start, bytes.Length - start).TrimStart(ChrW(&HFEFF))
            Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}
            Dim model As cModelData = serializer.Deserialize(Of cModelData)(json)
            If model Is Nothing Then Return 1
            Data = model
            mUnits = CType([Enum].Parse(GetType(eUnits), model.Units, True), eUnits)
            Results.Setup.Reset()
            Return 0
        Catch ex As Exception
            Return 1
        End Try
    End Function
End Class

''' <summary>
''' Opens model files.
''' </summary>
Public Class cFile
    Private ReadOnly mModel As cSapModel

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
    End Sub

    Public Function OpenFile(ByVal FileName As String) As Integer
        Return mModel.Load(FileName)
    End Function
End Class

#End Region

#Region "Grids and stories"

''' <summary>
''' ETABS grid systems.
''' </summary>
Public Class cGridSys
    Private ReadOnly mModel As cSapModel

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
    End Sub

    Public Function GetNameList(ByRef NumberNames As Integer, ByRef MyName() As String) As Integer
        If mModel.Data Is Nothing Then Return 1
        MyName = mModel.Data.GridSystems.Select(Function(g) g.Name).ToArray
        NumberNames = MyName.Length
        Return 0
    End Function

    Public Function GetGridSysType(ByVal Name As String, ByRef GridSysType As String) As Integer
        Dim grid = mModel.Data?.FindGrid(Name)
        If grid Is Nothing Then Return 1
        GridSysType = grid.Type
        Return 0
    End Function

    Public Function GetGridSysCartesian(ByVal Name As String, ByRef Xo As Double, ByRef Yo As Double, ByRef RZ As Double, ByRef StoryRangeIsDefault As Boolean, ByRef TopStory As String, ByRef BottomStory As String, ByRef BubbleSize As Double, ByRef GridColor As Integer,
                                        ByRef NumXLines As Integer, ByRef GridLineIDX() As String, ByRef OrdinateX() As Double, ByRef VisibleX() As Boolean, ByRef BubbleLocX() As String,
                                        ByRef NumYLines As Integer, ByRef GridLineIDY() As String, ByRef OrdinateY() As Double, ByRef VisibleY() As Boolean, ByRef BubbleLocY() As String,
                                        ByRef NumGenLines As Integer, ByRef GridLineIDGen() As String, ByRef GenOrdX1() As Double, ByRef GenOrdY1() As Double, ByRef GenOrdX2() As Double, ByRef GenOrdY2() As Double, ByRef VisibleGen() As Boolean, ByRef BubbleLocGen() As String) As Integer
        Dim grid = mModel.Data?.FindGrid(Name)
        If grid Is Nothing OrElse Not grid.Type.Equals("Cartesian", StringComparison.OrdinalIgnoreCase) Then Return 1
        Xo = grid.X : Yo = grid.Y : RZ = grid.RZ
        StoryRangeIsDefault = grid.StoryRangeIsDefault : TopStory = grid.TopStory : BottomStory = grid.BottomStory
        BubbleSize = grid.BubbleSize : GridColor = grid.Color
        ReadLines(grid.XLines, NumXLines, GridLineIDX, OrdinateX, VisibleX, BubbleLocX)
        ReadLines(grid.YLines, NumYLines, GridLineIDY, OrdinateY, VisibleY, BubbleLocY)
        Dim gen = grid.GeneralLines
        NumGenLines = gen.Count
        GridLineIDGen = gen.Select(Function(l) l.Id).ToArray
        GenOrdX1 = gen.Select(Function(l) l.X1).ToArray
        GenOrdY1 = gen.Select(Function(l) l.Y1).ToArray
        GenOrdX2 = gen.Select(Function(l) l.X2).ToArray
        GenOrdY2 = gen.Select(Function(l) l.Y2).ToArray
        VisibleGen = gen.Select(Function(l) l.Visible).ToArray
        BubbleLocGen = gen.Select(Function(l) l.Bubble).ToArray
        Return 0
    End Function

    Public Function GetGridSysCylindrical(ByVal Name As String, ByRef Xo As Double, ByRef Yo As Double, ByRef RZ As Double, ByRef StoryRangeIsDefault As Boolean, ByRef TopStory As String, ByRef BottomStory As String, ByRef BubbleSize As Double, ByRef GridColor As Integer,
                                          ByRef NumRLines As Integer, ByRef GridLineIDR() As String, ByRef OrdinateR() As Double, ByRef VisibleR() As Boolean, ByRef BubbleLocR() As String,
                                          ByRef NumTLines As Integer, ByRef GridLineIDT() As String, ByRef OrdinateT() As Double, ByRef VisibleT() As Boolean, ByRef BubbleLocT() As String) As Integer
        Dim grid = mModel.Data?.FindGrid(Name)
        If grid Is Nothing OrElse Not grid.Type.Equals("Cylindrical", StringComparison.OrdinalIgnoreCase) Then Return 1
        Xo = grid.X : Yo = grid.Y : RZ = grid.RZ
        StoryRangeIsDefault = grid.StoryRangeIsDefault : TopStory = grid.TopStory : BottomStory = grid.BottomStory
        BubbleSize = grid.BubbleSize : GridColor = grid.Color
        ReadLines(grid.XLines, NumRLines, GridLineIDR, OrdinateR, VisibleR, BubbleLocR)
        ReadLines(grid.YLines, NumTLines, GridLineIDT, OrdinateT, VisibleT, BubbleLocT)
        Return 0
    End Function

    Friend Shared Sub ReadLines(ByVal inLines As List(Of cGridLineData), ByRef outCount As Integer, ByRef outIds() As String, ByRef outOrdinates() As Double, ByRef outVisible() As Boolean, ByRef outBubbles() As String)
        outCount = inLines.Count
        outIds = inLines.Select(Function(l) l.Id).ToArray
        outOrdinates = inLines.Select(Function(l) l.Ordinate).ToArray
        outVisible = inLines.Select(Function(l) l.Visible).ToArray
        outBubbles = inLines.Select(Function(l) l.Bubble).ToArray
    End Sub
End Class

''' <summary>
''' SAP2000 coordinate (grid) systems: the same grid systems, with their Z lines and rotations.
''' </summary>
Public Class cCoordSys
    Private ReadOnly mModel As cSapModel

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
    End Sub

    Public Function GetNameList(ByRef NumberNames As Integer, ByRef MyName() As String) As Integer
        Return mModel.GridSys.GetNameList(NumberNames, MyName)
    End Function

    Public Function GetCoordSysType(ByVal Name As String, ByRef CSysType As String) As Integer
        Return mModel.GridSys.GetGridSysType(Name, CSysType)
    End Function

    ''' <summary>
    ''' Radial (R), angular (T) and Z lines of a cylindrical system. Names and ids are the line
    ''' labels; display ids number the lines from 1.
    ''' </summary>
    Public Function GetCoordSysCylindrical(ByVal Name As String, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef RZ As Double, ByRef RY As Double, ByRef RX As Double,
                                           ByRef NumRLines As Integer, ByRef NumTLines As Integer, ByRef NumZLines As Integer,
                                           ByRef RName() As String, ByRef TName() As String, ByRef ZName() As String, ByRef RCoord() As Double, ByRef TCoord() As Double, ByRef ZCoord() As Double,
                                           ByRef RId() As String, ByRef TId() As String, ByRef ZId() As String, ByRef RVisible() As Boolean, ByRef TVisible() As Boolean, ByRef ZVisible() As Boolean,
                                           ByRef RBubbleLoc() As String, ByRef TBubbleLoc() As String, ByRef ZBubbleLoc() As String, ByRef RDisplayId() As Integer, ByRef TDisplayId() As Integer, ByRef ZDisplayId() As Integer) As Integer
        Return ReadSystem(Name, "Cylindrical", X, Y, Z, RZ, RY, RX, NumRLines, NumTLines, NumZLines, RName, TName, ZName, RCoord, TCoord, ZCoord, RId, TId, ZId,
                          RVisible, TVisible, ZVisible, RBubbleLoc, TBubbleLoc, ZBubbleLoc, RDisplayId, TDisplayId, ZDisplayId)
    End Function

    ''' <summary>
    ''' X, Y and Z lines of a cartesian system, laid out as GetCoordSysCylindrical.
    ''' </summary>
    Public Function GetCoordSys_2(ByVal Name As String, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef RZ As Double, ByRef RY As Double, ByRef RX As Double,
                                  ByRef NumXLines As Integer, ByRef NumYLines As Integer, ByRef NumZLines As Integer,
                                  ByRef XName() As String, ByRef YName() As String, ByRef ZName() As String, ByRef XCoord() As Double, ByRef YCoord() As Double, ByRef ZCoord() As Double,
                                  ByRef XId() As String, ByRef YId() As String, ByRef ZId() As String, ByRef XVisible() As Boolean, ByRef YVisible() As Boolean, ByRef ZVisible() As Boolean,
                                  ByRef XBubbleLoc() As String, ByRef YBubbleLoc() As String, ByRef ZBubbleLoc() As String, ByRef XDisplayId() As Integer, ByRef YDisplayId() As Integer, ByRef ZDisplayId() As Integer) As Integer
        Return ReadSystem(Name, "Cartesian", X, Y, Z, RZ, RY, RX, NumXLines, NumYLines, NumZLines, XName, YName, ZName, XCoord, YCoord, ZCoord, XId, YId, ZId,
                          XVisible, YVisible, ZVisible, XBubbleLoc, YBubbleLoc, ZBubbleLoc, XDisplayId, YDisplayId, ZDisplayId)
    End Function

    Private Function ReadSystem(ByVal inName As String, ByVal inType As String, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef RZ As Double, ByRef RY As Double, ByRef RX As Double,
                                ByRef N1 As Integer, ByRef N2 As Integer, ByRef N3 As Integer, ByRef Name1() As String, ByRef Name2() As String, ByRef Name3() As String,
                                ByRef Coord1() As Double, ByRef Coord2() As Double, ByRef Coord3() As Double, ByRef Id1() As String, ByRef Id2() As String, ByRef Id3() As String,
                                ByRef Visible1() As Boolean, ByRef Visible2() As Boolean, ByRef Visible3() As Boolean, ByRef Bubble1() As String, ByRef Bubble2() As String, ByRef Bubble3() As String,
                                ByRef Display1() As Integer, ByRef Display2() As Integer, ByRef Display3() As Integer) As Integer
        Dim grid = mModel.Data?.FindGrid(inName)
        If grid Is Nothing OrElse Not grid.Type.Equals(inType, StringComparison.OrdinalIgnoreCase) Then Return 1
        X = grid.X : Y = grid.Y : Z = grid.Z
        RZ = grid.RZ : RY = grid.RY : RX = grid.RX
        cGridSys.ReadLines(grid.XLines, N1, Name1, Coord1, Visible1, Bubble1)
        cGridSys.ReadLines(grid.YLines, N2, Name2, Coord2, Visible2, Bubble2)
        cGridSys.ReadLines(grid.ZLines, N3, Name3, Coord3, Visible3, Bubble3)
        Id1 = Name1.ToArray : Id2 = Name2.ToArray : Id3 = Name3.ToArray
        Display1 = Enumerable.Range(1, N1).ToArray
        Display2 = Enumerable.Range(1, N2).ToArray
        Display3 = Enumerable.Range(1, N3).ToArray
        Return 0
    End Function
End Class

''' <summary>
''' ETABS stories. GetStories answers the base first; NumberStories counts it, and every array
''' holds NumberStories entries.
''' </summary>
Public Class cStory
    Private ReadOnly mModel As cSapModel

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
    End Sub

    Public Function GetStories(ByRef NumberStories As Integer, ByRef StoryNames() As String, ByRef StoryElevations() As Double, ByRef StoryHeights() As Double, ByRef IsMasterStory() As Boolean,
                               ByRef SimilarToStory() As String, ByRef SpliceAbove() As Boolean, ByRef SpliceHeight() As Double) As Integer
        If mModel.Data Is Nothing OrElse mModel.Data.Stories.Count = 0 Then Return 1
        Dim stories = mModel.Data.Stories
        NumberStories = stories.Count
        StoryNames = stories.Select(Function(s) s.Name).ToArray
        StoryElevations = stories.Select(Function(s) s.Elevation).ToArray
        StoryHeights = stories.Select(Function(s, i) If(i = 0, 0.0, s.Elevation - stories(i - 1).Elevation)).ToArray
        IsMasterStory = stories.Select(Function(s) s.IsMaster).ToArray
        SimilarToStory = stories.Select(Function(s) s.SimilarTo).ToArray
        SpliceAbove = stories.Select(Function(s) s.SpliceAbove).ToArray
        SpliceHeight = stories.Select(Function(s) s.SpliceHeight).ToArray
        Return 0
    End Function
End Class

#End Region

#Region "Objects"

''' <summary>
''' Point objects (joints).
''' </summary>
Public Class cPointObj
    Protected ReadOnly mModel As cSapModel

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
    End Sub

    Public Function GetNameList(ByRef NumberNames As Integer, ByRef MyName() As String) As Integer
        If mModel.Data Is Nothing Then Return 1
        MyName = mModel.Data.Joints.Select(Function(j) j.Name).ToArray
        NumberNames = MyName.Length
        Return 0
    End Function

    ''' <summary>
    ''' Only the global coordinate system is known; any other answers 1.
    ''' </summary>
    Public Function GetCoordCartesian(ByVal Name As String, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, Optional ByVal CSys As String = "Global") As Integer
        Dim joint = mModel.Data?.FindJoint(Name)
        If joint Is Nothing OrElse Not CSys.Equals("Global", StringComparison.OrdinalIgnoreCase) Then Return 1
        X = joint.X : Y = joint.Y : Z = joint.Z
        Return 0
    End Function

    Public Function GetRestraint(ByVal Name As String, ByRef Value() As Boolean) As Integer
        Dim joint = mModel.Data?.FindJoint(Name)
        If joint Is Nothing Then Return 1
        Value = New Boolean(5) {}
        For i As Integer = 0 To Math.Min(joint.Restraint.Count, 6) - 1
            Value(i) = joint.Restraint(i)
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Joint displacement loads, from the model's Loads.JointDispl list.
    ''' </summary>
    Public Function GetLoadDispl(ByVal Name As String, ByRef NumberItems As Integer, ByRef PointName() As String, ByRef LoadPat() As String, ByRef LCStep() As Integer, ByRef CSys() As String,
                                 ByRef U1() As Double, ByRef U2() As Double, ByRef U3() As Double, ByRef R1() As Double, ByRef R2() As Double, ByRef R3() As Double,
                                 Optional ByVal ItemType As eItemType = eItemType.Objects) As Integer
        If mModel.Data Is Nothing Then Return 1
        Dim loads = mModel.Data.SelectLoads(mModel.Data.Loads.JointDispl, Name, ItemType, False)
        If loads Is Nothing Then Return 1
        NumberItems = loads.Count
        PointName = loads.Select(Function(l) l.Item).ToArray
        LoadPat = loads.Select(Function(l) l.Pattern).ToArray
        LCStep = loads.Select(Function(l) l.LCStep).ToArray
        CSys = loads.Select(Function(l) l.CSys).ToArray
        U1 = loads.Select(Function(l) l.U(0)).ToArray
        U2 = loads.Select(Function(l) l.U(1)).ToArray
        U3 = loads.Select(Function(l) l.U(2)).ToArray
        R1 = loads.Select(Function(l) l.U(3)).ToArray
        R2 = loads.Select(Function(l) l.U(4)).ToArray
        R3 = loads.Select(Function(l) l.U(5)).ToArray
        Return 0
    End Function
End Class

''' <summary>
''' Point elements: the joints, as objects are not meshed.
''' </summary>
Public Class cPointElm
    Inherits cPointObj

    Friend Sub New(ByVal inModel As cSapModel)
        MyBase.New(inModel)
    End Sub
End Class

''' <summary>
''' Frame objects.
''' </summary>
Public Class cFrameObj
    Private ReadOnly mModel As cSapModel

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
    End Sub

    Public Function GetNameList(ByRef NumberNames As Integer, ByRef MyName() As String) As Integer
        If mModel.Data Is Nothing Then Return 1
        MyName = mModel.Data.Frames.Select(Function(f) f.Name).ToArray
        NumberNames = MyName.Length
        Return 0
    End Function

    Public Function GetNameListOnStory(ByVal StoryName As String, ByRef NumberNames As Integer, ByRef MyName() As String) As Integer
        If mModel.Data Is Nothing OrElse Not mModel.Data.Stories.Any(Function(s) Same(s.Name, StoryName)) Then Return 1
        MyName = mModel.Data.Frames.Where(Function(f) Same(f.Story, StoryName)).Select(Function(f) f.Name).ToArray
        NumberNames = MyName.Length
        Return 0
    End Function

    ''' <summary>
    ''' Every frame with its section, story, end joints and their global coordinates, local axis
    ''' angle, insertion offsets and cardinal point.
    ''' </summary>
    Public Function GetAllFrames(ByRef NumberNames As Integer, ByRef MyName() As String, ByRef PropName() As String, ByRef StoryName() As String, ByRef PointName1() As String, ByRef PointName2() As String,
                                 ByRef Point1X() As Double, ByRef Point1Y() As Double, ByRef Point1Z() As Double, ByRef Point2X() As Double, ByRef Point2Y() As Double, ByRef Point2Z() As Double, ByRef Angle() As Double,
                                 ByRef Offset1X() As Double, ByRef Offset2X() As Double, ByRef Offset1Y() As Double, ByRef Offset2Y() As Double, ByRef Offset1Z() As Double, ByRef Offset2Z() As Double,
                                 ByRef CardinalPoint() As Integer, Optional ByVal csys As String = "Global") As Integer
        If mModel.Data Is Nothing OrElse Not csys.Equals("Global", StringComparison.OrdinalIgnoreCase) Then Return 1
        Dim data = mModel.Data
        Dim frames = data.Frames
        Dim ends1 = frames.Select(Function(f) data.FindJoint(f.Point1)).ToArray
        Dim ends2 = frames.Select(Function(f) data.FindJoint(f.Point2)).ToArray
        If ends1.Contains(Nothing) OrElse ends2.Contains(Nothing) Then Return 1
        NumberNames = frames.Count
        MyName = frames.Select(Function(f) f.Name).ToArray
        PropName = frames.Select(Function(f) f.Section).ToArray
        StoryName = frames.Select(Function(f) f.Story).ToArray
        PointName1 = frames.Select(Function(f) f.Point1).ToArray
        PointName2 = frames.Select(Function(f) f.Point2).ToArray
        Point1X = ends1.Select(Function(j) j.X).ToArray
        Point1Y = ends1.Select(Function(j) j.Y).ToArray
        Point1Z = ends1.Select(Function(j) j.Z).ToArray
        Point2X = ends2.Select(Function(j) j.X).ToArray
        Point2Y = ends2.Select(Function(j) j.Y).ToArray
        Point2Z = ends2.Select(Function(j) j.Z).ToArray
        Angle = frames.Select(Function(f) f.Angle).ToArray
        Offset1X = frames.Select(Function(f) f.Offset1(0)).ToArray
        Offset1Y = frames.Select(Function(f) f.Offset1(1)).ToArray
        Offset1Z = frames.Select(Function(f) f.Offset1(2)).ToArray
        Offset2X = frames.Select(Function(f) f.Offset2(0)).ToArray
        Offset2Y = frames.Select(Function(f) f.Offset2(1)).ToArray
        Offset2Z = frames.Select(Function(f) f.Offset2(2)).ToArray
        CardinalPoint = frames.Select(Function(f) f.CardinalPoint).ToArray
        Return 0
    End Function

    Public Function GetPoints(ByVal Name As String, ByRef Point1 As String, ByRef Point2 As String) As Integer
        Dim frame = mModel.Data?.FindFrame(Name)
        If frame Is Nothing Then Return 1
        Point1 = frame.Point1
        Point2 = frame.Point2
        Return 0
    End Function

    Public Function GetSection(ByVal Name As String, ByRef PropName As String, ByRef SAuto As String) As Integer
        Dim frame = mModel.Data?.FindFrame(Name)
        If frame Is Nothing Then Return 1
        PropName = frame.Section
        SAuto = frame.AutoSelect
        Return 0
    End Function

    ''' <summary>
    ''' Offsets are 3-element arrays (global X, Y, Z), given in CSys "Global".
    ''' </summary>
    Public Function GetInsertionPoint(ByVal Name As String, ByRef CardinalPoint As Integer, ByRef Mirror2 As Boolean, ByRef StiffTransform As Boolean, ByRef Offset1() As Double, ByRef Offset2() As Double, ByRef CSys As String) As Integer
        Dim frame = mModel.Data?.FindFrame(Name)
        If frame Is Nothing Then Return 1
        CardinalPoint = frame.CardinalPoint
        Mirror2 = frame.Mirror2
        StiffTransform = frame.StiffTransform
        Offset1 = frame.Offset1.Take(3).ToArray
        Offset2 = frame.Offset2.Take(3).ToArray
        CSys = "Global"
        Return 0
    End Function

    Public Function GetLocalAxes(ByVal Name As String, ByRef Ang As Double, ByRef Advanced As Boolean) As Integer
        Dim frame = mModel.Data?.FindFrame(Name)
        If frame Is Nothing Then Return 1
        Ang = frame.Angle
        Advanced = frame.Advanced
        Return 0
    End Function

    Public Function GetLoadDistributed(ByVal Name As String, ByRef NumberItems As Integer, ByRef FrameName() As String, ByRef LoadPat() As String, ByRef MyType() As Integer, ByRef CSys() As String, ByRef Dir() As Integer,
                                       ByRef RD1() As Double, ByRef RD2() As Double, ByRef Dist1() As Double, ByRef Dist2() As Double, ByRef Val1() As Double, ByRef Val2() As Double,
                                       Optional ByVal ItemType As eItemType = eItemType.Objects) As Integer
        If mModel.Data Is Nothing Then Return 1
        Dim loads = mModel.Data.SelectLoads(mModel.Data.Loads.FrameDistributed, Name, ItemType, True)
        If loads Is Nothing Then Return 1
        NumberItems = loads.Count
        FrameName = loads.Select(Function(l) l.Item).ToArray
        LoadPat = loads.Select(Function(l) l.Pattern).ToArray
        MyType = loads.Select(Function(l) l.Type).ToArray
        CSys = loads.Select(Function(l) l.CSys).ToArray
        Dir = loads.Select(Function(l) l.Dir).ToArray
        RD1 = loads.Select(Function(l) l.RD1).ToArray
        RD2 = loads.Select(Function(l) l.RD2).ToArray
        Dist1 = loads.Select(Function(l) l.Dist1).ToArray
        Dist2 = loads.Select(Function(l) l.Dist2).ToArray
        Val1 = loads.Select(Function(l) l.Val1).ToArray
        Val2 = loads.Select(Function(l) l.Val2).ToArray
        Return 0
    End Function

    Public Function GetLoadPoint(ByVal Name As String, ByRef NumberItems As Integer, ByRef FrameName() As String, ByRef LoadPat() As String, ByRef MyType() As Integer, ByRef CSys() As String, ByRef Dir() As Integer,
                                 ByRef RelDist() As Double, ByRef Dist() As Double, ByRef Val() As Double, Optional ByVal ItemType As eItemType = eItemType.Objects) As Integer
        If mModel.Data Is Nothing Then Return 1
        Dim loads = mModel.Data.SelectLoads(mModel.Data.Loads.FramePoint, Name, ItemType, True)
        If loads Is Nothing Then Return 1
        NumberItems = loads.Count
        FrameName = loads.Select(Function(l) l.Item).ToArray
        LoadPat = loads.Select(Function(l) l.Pattern).ToArray
        MyType = loads.Select(Function(l) l.Type).ToArray
        CSys = loads.Select(Function(l) l.CSys).ToArray
        Dir = loads.Select(Function(l) l.Dir).ToArray
        RelDist = loads.Select(Function(l) l.RD1).ToArray
        Dist = loads.Select(Function(l) l.Dist1).ToArray
        Val = loads.Select(Function(l) l.Val1).ToArray
        Return 0
    End Function

    Public Function GetLoadTemperature(ByVal Name As String, ByRef NumberItems As Integer, ByRef FrameName() As String, ByRef LoadPat() As String, ByRef MyType() As Integer, ByRef Val() As Double, ByRef PatternName() As String,
                                       Optional ByVal ItemType As eItemType = eItemType.Objects) As Integer
        If mModel.Data Is Nothing Then Return 1
        Dim loads = mModel.Data.SelectLoads(mModel.Data.Loads.FrameTemperature, Name, ItemType, True)
        If loads Is Nothing Then Return 1
        NumberItems = loads.Count
        FrameName = loads.Select(Function(l) l.Item).ToArray
        LoadPat = loads.Select(Function(l) l.Pattern).ToArray
        MyType = loads.Select(Function(l) l.Type).ToArray
        Val = loads.Select(Function(l) l.Val1).ToArray
        PatternName = loads.Select(Function(l) l.PatternName).ToArray
        Return 0
    End Function
End Class

''' <summary>
''' Area objects (shells).
''' </summary>
Public Class cAreaObj
    Protected ReadOnly mModel As cSapModel

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
    End Sub

    Public Function GetNameList(ByRef NumberNames As Integer, ByRef MyName() As String) As Integer
        If mModel.Data Is Nothing Then Return 1
        MyName = mModel.Data.Areas.Select(Function(a) a.Name).ToArray
        NumberNames = MyName.Length
        Return 0
    End Function

    Public Function GetPoints(ByVal Name As String, ByRef NumberPoints As Integer, ByRef Point() As String) As Integer
        Dim area = mModel.Data?.FindArea(Name)
        If area Is Nothing Then Return 1
        Point = area.Points.ToArray
        NumberPoints = Point.Length
        Return 0
    End Function

    Public Function GetProperty(ByVal Name As String, ByRef PropName As String) As Integer
        Dim area = mModel.Data?.FindArea(Name)
        If area Is Nothing Then Return 1
        PropName = area.Property
        Return 0
    End Function

    Public Function GetDesignOrientation(ByVal Name As String, ByRef DesignOrientation As eAreaDesignOrientation) As Integer
        Dim area = mModel.Data?.FindArea(Name)
        If area Is Nothing Then Return 1
        DesignOrientation = CType([Enum].Parse(GetType(eAreaDesignOrientation), area.DesignOrientation, True), eAreaDesignOrientation)
        Return 0
    End Function
End Class

''' <summary>
''' Area elements: the area objects, as objects are not meshed.
''' </summary>
Public Class cAreaElm
    Inherits cAreaObj

    Friend Sub New(ByVal inModel As cSapModel)
        MyBase.New(inModel)
    End Sub
End Class

''' <summary>
''' Solid objects (SAP2000), eight corner joints each.
''' </summary>
Public Class cSolidObj
    Private ReadOnly mModel As cSapModel

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
    End Sub

    Public Function GetNameList(ByRef NumberNames As Integer, ByRef MyName() As String) As Integer
        If mModel.Data Is Nothing Then Return 1
        MyName = mModel.Data.Solids.Select(Function(s) s.Name).ToArray
        NumberNames = MyName.Length
        Return 0
    End Function

    Public Function GetPoints(ByVal Name As String, ByRef Point() As String) As Integer
        Dim solid = mModel.Data?.Solids.FirstOrDefault(Function(s) Same(s.Name, Name))
        If solid Is Nothing OrElse solid.Points.Count <> 8 Then Return 1
        Point = solid.Points.ToArray
        Return 0
    End Function
End Class

#End Region

#Region "Properties"

''' <summary>
''' Frame sections. A getter for another shape than the section's answers 1.
''' </summary>
Public Class cPropFrame
    Private ReadOnly mModel As cSapModel

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
    End Sub

    Private Function Find(ByVal inName As String, ByVal inType As eFramePropType) As cFrameSectionData
        Dim section = mModel.Data?.FindSection(inName)
        If section Is Nothing OrElse section.PropType <> inType Then Return Nothing
        Return section
    End Function

    Public Function GetTypeOAPI(ByVal Name As String, ByRef PropType As eFramePropType) As Integer
        Dim section = mModel.Data?.FindSection(Name)
        If section Is Nothing Then Return 1
        PropType = section.PropType
        Return 0
    End Function

    Public Function GetSectProps(ByVal Name As String, ByRef Area As Double, ByRef As2 As Double, ByRef As3 As Double, ByRef Torsion As Double, ByRef I22 As Double, ByRef I33 As Double,
                                 ByRef S22 As Double, ByRef S33 As Double, ByRef Z22 As Double, ByRef Z33 As Double, ByRef R22 As Double, ByRef R33 As Double) As Integer
        Dim section = mModel.Data?.FindSection(Name)
        If section Is Nothing Then Return 1
        Dim p(11) As Double
        For i As Integer = 0 To Math.Min(section.Props.Count, 12) - 1
            p(i) = section.Props(i)
        Next
        Area = p(0) : As2 = p(1) : As3 = p(2) : Torsion = p(3) : I22 = p(4) : I33 = p(5)
        S22 = p(6) : S33 = p(7) : Z22 = p(8) : Z33 = p(9) : R22 = p(10) : R33 = p(11)
        Return 0
    End Function

    Public Function GetModifiers(ByVal Name As String, ByRef Value() As Double) As Integer
        Dim section = mModel.Data?.FindSection(Name)
        If section Is Nothing Then Return 1
        Value = Enumerable.Repeat(1.0, 8).ToArray
        For i As Integer = 0 To Math.Min(section.Modifiers.Count, 8) - 1
            Value(i) = section.Modifiers(i)
        Next
        Return 0
    End Function

    Public Function GetRectangle(ByVal Name As String, ByRef FileName As String, ByRef MatProp As String, ByRef T3 As Double, ByRef T2 As Double, ByRef Color As Integer, ByRef Notes As String, ByRef GUID As String) As Integer
        Dim s = Find(Name, eFramePropType.Rectangular)
        If s Is Nothing Then Return 1
        s.Common(FileName, MatProp, Color, Notes, GUID)
        T3 = s.T3 : T2 = s.T2
        Return 0
    End Function

    Public Function GetCircle(ByVal Name As String, ByRef FileName As String, ByRef MatProp As String, ByRef T3 As Double, ByRef Color As Integer, ByRef Notes As String, ByRef GUID As String) As Integer
        Dim s = Find(Name, eFramePropType.Circle)
        If s Is Nothing Then Return 1
        s.Common(FileName, MatProp, Color, Notes, GUID)
        T3 = s.T3
        Return 0
    End Function

    Public Function GetPipe(ByVal Name As String, ByRef FileName As String, ByRef MatProp As String, ByRef T3 As Double, ByRef TW As Double, ByRef Color As Integer, ByRef Notes As String, ByRef GUID As String) As Integer
        Dim s = Find(Name, eFramePropType.Pipe)
        If s Is Nothing Then Return 1
        s.Common(FileName, MatProp, Color, Notes, GUID)
        T3 = s.T3 : TW = s.Tw
        Return 0
    End Function

    Public Function GetISection(ByVal Name As String, ByRef FileName As String, ByRef MatProp As String, ByRef T3 As Double, ByRef T2 As Double, ByRef Tf As Double, ByRef Tw As Double,
                                ByRef T2b As Double, ByRef Tfb As Double, ByRef Color As Integer, ByRef Notes As String, ByRef GUID As String) As Integer
        Dim s = Find(Name, eFramePropType.I)
        If s Is Nothing Then Return 1
        s.Common(FileName, MatProp, Color, Notes, GUID)
        T3 = s.T3 : T2 = s.T2 : Tf = s.Tf : Tw = s.Tw
        T2b = If(s.T2b = 0, s.T2, s.T2b)
        Tfb = If(s.Tfb = 0, s.Tf, s.Tfb)
        Return 0
    End Function

    Public Function GetChannel(ByVal Name As String, ByRef FileName As String, ByRef MatProp As String, ByRef T3 As Double, ByRef T2 As Double, ByRef Tf As Double, ByRef Tw As Double, ByRef Color As Integer, ByRef Notes As String, ByRef GUID As String) As Integer
        Return GetFlanged(Name, eFramePropType.Channel, FileName, MatProp, T3, T2, Tf, Tw, Color, Notes, GUID)
    End Function

    Public Function GetTee(ByVal Name As String, ByRef FileName As String, ByRef MatProp As String, ByRef T3 As Double, ByRef T2 As Double, ByRef Tf As Double, ByRef Tw As Double, ByRef Color As Integer, ByRef Notes As String, ByRef GUID As String) As Integer
        Return GetFlanged(Name, eFramePropType.T, FileName, MatProp, T3, T2, Tf, Tw, Color, Notes, GUID)
    End Function

    Public Function GetAngle(ByVal Name As String, ByRef FileName As String, ByRef MatProp As String, ByRef T3 As Double, ByRef T2 As Double, ByRef Tf As Double, ByRef Tw As Double, ByRef Color As Integer, ByRef Notes As String, ByRef GUID As String) As Integer
        Return GetFlanged(Name, eFramePropType.Angle, FileName, MatProp, T3, T2, Tf, Tw, Color, Notes, GUID)
    End Function

    Public Function GetTube(ByVal Name As String, ByRef FileName As String, ByRef MatProp As String, ByRef T3 As Double, ByRef T2 As Double, ByRef Tf As Double, ByRef Tw As Double, ByRef Color As Integer, ByRef Notes As String, ByRef GUID As String) As Integer
        Return GetFlanged(Name, eFramePropType.Box, FileName, MatProp, T3, T2, Tf, Tw, Color, Notes, GUID)
    End Function

    Private Function GetFlanged(ByVal inName As String, ByVal inType As eFramePropType, ByRef FileName As String, ByRef MatProp As String, ByRef T3 As Double, ByRef T2 As Double, ByRef Tf As Double, ByRef Tw As Double, ByRef Color As Integer, ByRef Notes As String, ByRef GUID As String) As Integer
        Dim s = Find(inName, inType)
        If s Is Nothing Then Return 1
        s.Common(FileName, MatProp, Color, Notes, GUID)
        T3 = s.T3 : T2 = s.T2 : Tf = s.Tf : Tw = s.Tw
        Return 0
    End Function

    Public Function GetConcreteTee(ByVal Name As String, ByRef FileName As String, ByRef MatProp As String, ByRef T3 As Double, ByRef T2 As Double, ByRef Tf As Double, ByRef TwF As Double, ByRef TwT As Double,
                                   ByRef IsTTBeam As Boolean, ByRef Color As Integer, ByRef Notes As String, ByRef GUID As String) As Integer
        Dim s = Find(Name, eFramePropType.ConcreteTee)
        If s Is Nothing Then Return 1
        s.Common(FileName, MatProp, Color, Notes, GUID)
        T3 = s.T3 : T2 = s.T2 : Tf = s.Tf : TwF = s.TwF : TwT = s.TwT
        IsTTBeam = s.IsTTBeam
        Return 0
    End Function

    Public Function GetConcreteL(ByVal Name As String, ByRef FileName As String, ByRef MatProp As String, ByRef T3 As Double, ByRef T2 As Double, ByRef Tf As Double, ByRef TwC As Double, ByRef TwT As Double,
                                 ByRef MirrorAbout2 As Boolean, ByRef MirrorAbout3 As Boolean, ByRef Color As Integer, ByRef Notes As String, ByRef GUID As String) As Integer
        Dim s = Find(Name, eFramePropType.Concrete_L)
        If s Is Nothing Then Return 1
        s.Common(FileName, MatProp, Color, Notes, GUID)
        T3 = s.T3 : T2 = s.T2 : Tf = s.Tf : TwC = s.TwC : TwT = s.TwT
        MirrorAbout2 = s.Mirror2 : MirrorAbout3 = s.Mirror3
        Return 0
    End Function
End Class

''' <summary>
''' Area properties. ETABS kinds (Slab, Wall, Deck) answer GetSlab, GetWall and GetDeck; SAP2000
''' kinds answer GetShell_1 (Shell), GetPlane (Plane) and GetAsolid (Asolid). A getter for another
''' kind answers 1.
''' </summary>
Public Class cPropArea
    Private ReadOnly mModel As cSapModel

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
    End Sub

    Private Function Find(ByVal inName As String, ByVal inKind As String) As cAreaPropData
        Dim prop = mModel.Data?.FindAreaProp(inName)
        If prop Is Nothing OrElse Not prop.Kind.Equals(inKind, StringComparison.OrdinalIgnoreCase) Then Return Nothing
        Return prop
    End Function

    ''' <summary>
    ''' PropType 0 lists every property; 1, 2 or 3 only those GetTypeOAPI answers with that value.
    ''' </summary>
    Public Function GetNameList(ByRef NumberNames As Integer, ByRef MyName() As String, Optional ByVal PropType As Integer = 0) As Integer
        If mModel.Data Is Nothing Then Return 1
        MyName = mModel.Data.AreaProperties.Where(Function(p) PropType = 0 OrElse p.TypeNumber = PropType).Select(Function(p) p.Name).ToArray
        NumberNames = MyName.Length
        Return 0
    End Function

    ''' <summary>
    ''' 1 shell (Shell, Slab, Wall, Deck), 2 plane, 3 asolid.
    ''' </summary>
    Public Function GetTypeOAPI(ByVal Name As String, ByRef PropType As Integer) As Integer
        Dim prop = mModel.Data?.FindAreaProp(Name)
        If prop Is Nothing Then Return 1
        PropType = prop.TypeNumber
        Return 0
    End Function

    Public Function GetSlab(ByVal Name As String, ByRef SlabType As eSlabType, ByRef ShellType As eShellType, ByRef MatProp As String, ByRef Thickness As Double, ByRef color As Integer, ByRef notes As String, ByRef GUID As String) As Integer
        Dim p = Find(Name, "Slab")
        If p Is Nothing Then Return 1
        SlabType = CType([Enum].Parse(GetType(eSlabType), p.Type, True), eSlabType)
        Return p.Common(ShellType, MatProp, Thickness, color, notes, GUID)
    End Function

    Public Function GetWall(ByVal Name As String, ByRef WallPropType As eWallPropType, ByRef ShellType As eShellType, ByRef MatProp As String, ByRef Thickness As Double, ByRef color As Integer, ByRef notes As String, ByRef GUID As String) As Integer
        Dim p = Find(Name, "Wall")
        If p Is Nothing Then Return 1
        WallPropType = CType([Enum].Parse(GetType(eWallPropType), p.Type, True), eWallPropType)
        Return p.Common(ShellType, MatProp, Thickness, color, notes, GUID)
    End Function

    Public Function GetDeck(ByVal Name As String, ByRef DeckType As eDeckType, ByRef ShellType As eShellType, ByRef DeckMatProp As String, ByRef Thickness As Double, ByRef color As Integer, ByRef notes As String, ByRef GUID As String) As Integer
        Dim p = Find(Name, "Deck")
        If p Is Nothing Then Return 1
        DeckType = CType([Enum].Parse(GetType(eDeckType), p.Type, True), eDeckType)
        Return p.Common(ShellType, DeckMatProp, Thickness, color, notes, GUID)
    End Function

    Public Function GetShell_1(ByVal Name As String, ByRef ShellType As Integer, ByRef IncludeDrillingDOF As Boolean, ByRef MatProp As String, ByRef MatAng As Double, ByRef Thickness As Double, ByRef Bending As Double,
                               ByRef Color As Integer, ByRef Notes As String, ByRef GUID As String) As Integer
        Dim p = Find(Name, "Shell")
        If p Is Nothing Then Return 1
        Dim shell As eShellType
        p.Common(shell, MatProp, Thickness, Color, Notes, GUID)
        ShellType = shell
        IncludeDrillingDOF = p.DrillingDOF
        MatAng = p.Angle
        Bending = If(p.Bending = 0, p.Thickness, p.Bending)
        Return 0
    End Function

    ''' <summary>
    ''' Answers 1 for a shell without layers.
    ''' </summary>
    Public Function GetShellLayer_1(ByVal Name As String, ByRef NumberLayers As Integer, ByRef LayerName() As String, ByRef Dist() As Double, ByRef Thickness() As Double, ByRef MyType() As Integer,
                                    ByRef NumIntegrationPts() As Integer, ByRef MatProp() As String, ByRef MatAng() As Double, ByRef S11Type() As Integer, ByRef S22Type() As Integer, ByRef S12Type() As Integer) As Integer
        Dim p = Find(Name, "Shell")
        If p Is Nothing OrElse p.Layers.Count = 0 Then Return 1
        Dim layers = p.Layers
        NumberLayers = layers.Count
        LayerName = layers.Select(Function(l) l.Name).ToArray
        Dist = layers.Select(Function(l) l.Dist).ToArray
        Thickness = layers.Select(Function(l) l.Thickness).ToArray
        MyType = layers.Select(Function(l) l.Type).ToArray
        NumIntegrationPts = layers.Select(Function(l) l.IntPoints).ToArray
        MatProp = layers.Select(Function(l) l.Material).ToArray
        MatAng = layers.Select(Function(l) l.Angle).ToArray
        S11Type = layers.Select(Function(l) l.S11Type).ToArray
        S22Type = layers.Select(Function(l) l.S22Type).ToArray
        S12Type = layers.Select(Function(l) l.S12Type).ToArray
        Return 0
    End Function

    Public Function GetPlane(ByVal Name As String, ByRef MyType As Integer, ByRef MatProp As String, ByRef MatAng As Double, ByRef Thickness As Double, ByRef Incompatible As Boolean,
                             ByRef Color As Integer, ByRef Notes As String, ByRef GUID As String) As Integer
        Dim p = Find(Name, "Plane")
        If p Is Nothing Then Return 1
        Integer.TryParse(p.Type, MyType)
        MatProp = p.Material : MatAng = p.Angle : Thickness = p.Thickness : Incompatible = p.Incompatible
        Color = p.Color : Notes = p.Notes : GUID = p.GUID
        Return 0
    End Function

    Public Function GetAsolid(ByVal Name As String, ByRef MatProp As String, ByRef MatAng As Double, ByRef Arc As Double, ByRef Incompatible As Boolean, ByRef CSys As String,
                              ByRef Color As Integer, ByRef Notes As String, ByRef GUID As String) As Integer
        Dim p = Find(Name, "Asolid")
        If p Is Nothing Then Return 1
        MatProp = p.Material : MatAng = p.Angle : Arc = p.Arc : Incompatible = p.Incompatible : CSys = p.CSys
        Color = p.Color : Notes = p.Notes : GUID = p.GUID
        Return 0
    End Function
End Class

''' <summary>
''' Isotropic materials.
''' </summary>
Public Class cPropMaterial
    Private ReadOnly mModel As cSapModel

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
    End Sub

    ''' <summary>
    ''' MatType 0 lists every material, otherwise only those of that type.
    ''' </summary>
    Public Function GetNameList(ByRef NumberNames As Integer, ByRef MyName() As String, Optional ByVal MatType As eMatType = CType(0, eMatType)) As Integer
        If mModel.Data Is Nothing Then Return 1
        MyName = mModel.Data.Materials.Where(Function(m) MatType = 0 OrElse m.MatType = MatType).Select(Function(m) m.Name).ToArray
        NumberNames = MyName.Length
        Return 0
    End Function

    ''' <summary>
    ''' Values do not depend on temperature. G is E / (2 (1 + U)).
    ''' </summary>
    Public Function GetMPIsotropic(ByVal Name As String, ByRef E As Double, ByRef U As Double, ByRef A As Double, ByRef G As Double, Optional ByVal Temp As Double = 0) As Integer
        Dim mat = mModel.Data?.FindMaterial(Name)
        If mat Is Nothing Then Return 1
        E = mat.E : U = mat.U : A = mat.A
        G = mat.E / (2 * (1 + mat.U))
        Return 0
    End Function

    Public Function GetWeightAndMass(ByVal Name As String, ByRef W As Double, ByRef M As Double, Optional ByVal Temp As Double = 0) As Integer
        Dim mat = mModel.Data?.FindMaterial(Name)
        If mat Is Nothing Then Return 1
        W = mat.W : M = mat.M
        Return 0
    End Function

    ''' <summary>
    ''' SymType 0: isotropic.
    ''' </summary>
    Public Function GetTypeOAPI(ByVal Name As String, ByRef MatType As eMatType, ByRef SymType As Integer) As Integer
        Dim mat = mModel.Data?.FindMaterial(Name)
        If mat Is Nothing Then Return 1
        MatType = mat.MatType
        SymType = 0
        Return 0
    End Function
End Class

#End Region

#Region "Loads and analysis"

Public Class cLoadPatterns
    Private ReadOnly mModel As cSapModel

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
    End Sub

    Public Function GetLoadType(ByVal Name As String, ByRef MyType As eLoadPatternType) As Integer
        Dim pattern = mModel.Data?.LoadPatterns.FirstOrDefault(Function(p) Same(p.Name, Name))
        If pattern Is Nothing Then Return 1
        MyType = CType([Enum].Parse(GetType(eLoadPatternType), pattern.Type, True), eLoadPatternType)
        Return 0
    End Function
End Class

Public Class cLoadCases
    Private ReadOnly mModel As cSapModel

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
    End Sub

    ''' <summary>
    ''' A combo's name is not a load case and answers 1.
    ''' </summary>
    Public Function GetTypeOAPI_1(ByVal Name As String, ByRef CaseType As eLoadCaseType, ByRef SubType As Integer, ByRef DesignType As eLoadPatternType, ByRef DesignTypeOption As Integer, ByRef Auto As Integer) As Integer
        Dim loadCase = mModel.Data?.FindCase(Name)
        If loadCase Is Nothing Then Return 1
        CaseType = CType([Enum].Parse(GetType(eLoadCaseType), loadCase.Type, True), eLoadCaseType)
        SubType = loadCase.SubType
        DesignType = CType([Enum].Parse(GetType(eLoadPatternType), loadCase.DesignType, True), eLoadPatternType)
        DesignTypeOption = loadCase.DesignTypeOption
        Auto = loadCase.Auto
        Return 0
    End Function
End Class

Public Class cAnalyze
    Private ReadOnly mModel As cSapModel

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
    End Sub

    ''' <summary>
    ''' Status: 1 not run, 2 could not start, 3 not finished, 4 finished.
    ''' </summary>
    Public Function GetCaseStatus(ByRef NumberItems As Integer, ByRef CaseName() As String, ByRef Status() As Integer) As Integer
        If mModel.Data Is Nothing Then Return 1
        CaseName = mModel.Data.LoadCases.Select(Function(c) c.Name).ToArray
        Status = mModel.Data.LoadCases.Select(Function(c) c.Status).ToArray
        NumberItems = CaseName.Length
        Return 0
    End Function
End Class

''' <summary>
''' Which cases and combos, and which modes, the results getters answer for.
''' </summary>
Public Class cAnalysisResultsSetup
    Private ReadOnly mModel As cSapModel
    Friend ReadOnly Cases As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Friend ReadOnly Combos As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private mFirstMode As Integer = 1
    Private mLastMode As Integer = 1
    Private mAllModes As Boolean = True

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
    End Sub

    Friend Sub Reset()
        Cases.Clear()
        Combos.Clear()
        mAllModes = True
    End Sub

    Public Function DeselectAllCasesAndCombosForOutput() As Integer
        Cases.Clear()
        Combos.Clear()
        Return 0
    End Function

    Public Function SetCaseSelectedForOutput(ByVal Name As String, Optional ByVal Selected As Boolean = True) As Integer
        If mModel.Data?.FindCase(Name) Is Nothing Then Return 1
        If Selected Then Cases.Add(Name) Else Cases.Remove(Name)
        Return 0
    End Function

    Public Function SetComboSelectedForOutput(ByVal Name As String, Optional ByVal Selected As Boolean = True) As Integer
        If mModel.Data Is Nothing OrElse Not mModel.Data.Combos.Any(Function(c) Same(c.Name, Name)) Then Return 1
        If Selected Then Combos.Add(Name) Else Combos.Remove(Name)
        Return 0
    End Function

    ''' <summary>
    ''' Mode shapes are answered for modes FirstMode to LastMode, or for all modes.
    ''' </summary>
    Public Function SetOptionModeShape(ByVal FirstMode As Integer, ByVal LastMode As Integer, Optional ByVal AllModes As Boolean = False) As Integer
        mFirstMode = FirstMode
        mLastMode = LastMode
        mAllModes = AllModes
        Return 0
    End Function

    ''' <summary>
    ''' True for a row of a selected case or combo, within the mode range when it is a mode shape.
    ''' </summary>
    Friend Function Wanted(ByVal inCase As String, ByVal inStepType As String, ByVal inStepNum As Double) As Boolean
        If Not Cases.Contains(inCase) AndAlso Not Combos.Contains(inCase) Then Return False
        If mAllModes OrElse Not "Mode".Equals(inStepType, StringComparison.OrdinalIgnoreCase) Then Return True
        Return inStepNum >= mFirstMode AndAlso inStepNum <= mLastMode
    End Function
End Class

''' <summary>
''' Analysis results, as the model file holds them, for the cases and combos selected for output.
''' </summary>
Public Class cAnalysisResults
    Private ReadOnly mModel As cSapModel
    Public ReadOnly Property Setup As cAnalysisResultsSetup

    Friend Sub New(ByVal inModel As cSapModel)
        mModel = inModel
        Setup = New cAnalysisResultsSetup(inModel)
    End Sub

    ''' <summary>
    ''' Selects rows of one object or element (ObjectElm, Element) or of the group "ALL" (GroupElm).
    ''' Nothing when the name is unknown.
    ''' </summary>
    Private Function Pick(Of T)(ByVal inRows As List(Of T), ByVal inName As String, ByVal inItemType As eItemTypeElm, ByVal inExists As Boolean, ByVal inItem As Func(Of T, String)) As List(Of T)
        Select Case inItemType
            Case eItemTypeElm.ObjectElm, eItemTypeElm.Element
                If Not inExists Then Return Nothing
                Return inRows.Where(Function(r) Same(inItem(r), inName)).ToList
            Case eItemTypeElm.GroupElm
                If Not Same(inName, "ALL") Then Return Nothing
                Return inRows
        End Select
        Return Nothing
    End Function

    Public Function JointDispl(ByVal Name As String, ByVal ItemTypeElm As eItemTypeElm, ByRef NumberResults As Integer, ByRef Obj() As String, ByRef Elm() As String,
                               ByRef LoadCase() As String, ByRef StepType() As String, ByRef StepNum() As Double,
                               ByRef U1() As Double, ByRef U2() As Double, ByRef U3() As Double, ByRef R1() As Double, ByRef R2() As Double, ByRef R3() As Double) As Integer
        Dim data = mModel.Data
        If data Is Nothing Then Return 1
        Dim rows = Pick(data.Results.JointDispl, Name, ItemTypeElm, data.FindJoint(Name) IsNot Nothing, Function(r) r.Point)
        If rows Is Nothing Then Return 1
        rows = rows.Where(Function(r) Setup.Wanted(r.Case, r.StepType, r.StepNum)).ToList
        NumberResults = rows.Count
        Obj = rows.Select(Function(r) r.Point).ToArray
        Elm = Obj.ToArray
        LoadCase = rows.Select(Function(r) r.Case).ToArray
        StepType = rows.Select(Function(r) r.StepType).ToArray
        StepNum = rows.Select(Function(r) r.StepNum).ToArray
        U1 = rows.Select(Function(r) r.U(0)).ToArray
        U2 = rows.Select(Function(r) r.U(1)).ToArray
        U3 = rows.Select(Function(r) r.U(2)).ToArray
        R1 = rows.Select(Function(r) r.U(3)).ToArray
        R2 = rows.Select(Function(r) r.U(4)).ToArray
        R3 = rows.Select(Function(r) r.U(5)).ToArray
        Return 0
    End Function

    Public Function FrameForce(ByVal Name As String, ByVal ItemTypeElm As eItemTypeElm, ByRef NumberResults As Integer, ByRef Obj() As String, ByRef ObjSta() As Double, ByRef Elm() As String, ByRef ElmSta() As Double,
                               ByRef LoadCase() As String, ByRef StepType() As String, ByRef StepNum() As Double,
                               ByRef P() As Double, ByRef V2() As Double, ByRef V3() As Double, ByRef T() As Double, ByRef M2() As Double, ByRef M3() As Double) As Integer
        Dim data = mModel.Data
        If data Is Nothing Then Return 1
        Dim rows = Pick(data.Results.FrameForce, Name, ItemTypeElm, data.FindFrame(Name) IsNot Nothing, Function(r) r.Frame)
        If rows Is Nothing Then Return 1
        rows = rows.Where(Function(r) Setup.Wanted(r.Case, r.StepType, r.StepNum)).ToList
        NumberResults = rows.Count
        Obj = rows.Select(Function(r) r.Frame).ToArray
        ObjSta = rows.Select(Function(r) r.Station).ToArray
        Elm = Obj.ToArray
        ElmSta = ObjSta.ToArray
        LoadCase = rows.Select(Function(r) r.Case).ToArray
        StepType = rows.Select(Function(r) r.StepType).ToArray
        StepNum = rows.Select(Function(r) r.StepNum).ToArray
        P = rows.Select(Function(r) r.F(0)).ToArray
        V2 = rows.Select(Function(r) r.F(1)).ToArray
        V3 = rows.Select(Function(r) r.F(2)).ToArray
        T = rows.Select(Function(r) r.F(3)).ToArray
        M2 = rows.Select(Function(r) r.F(4)).ToArray
        M3 = rows.Select(Function(r) r.F(5)).ToArray
        Return 0
    End Function

    ''' <summary>
    ''' Periods of the selected modal cases, with frequency 1/T, circular frequency 2 pi/T and
    ''' eigenvalue (2 pi/T)^2.
    ''' </summary>
    Public Function ModalPeriod(ByRef NumberResults As Integer, ByRef LoadCase() As String, ByRef StepType() As String, ByRef StepNum() As Double, ByRef Period() As Double,
                                ByRef Frequency() As Double, ByRef CircFreq() As Double, ByRef EigenValue() As Double) As Integer
        Dim rows = SelectedModes()
        If rows Is Nothing Then Return 1
        NumberResults = rows.Count
        LoadCase = rows.Select(Function(r) r.Case).ToArray
        StepType = rows.Select(Function(r) "Mode").ToArray
        StepNum = rows.Select(Function(r) CDbl(r.Mode)).ToArray
        Period = rows.Select(Function(r) r.Period).ToArray
        Frequency = rows.Select(Function(r) 1 / r.Period).ToArray
        CircFreq = rows.Select(Function(r) 2 * Math.PI / r.Period).ToArray
        EigenValue = rows.Select(Function(r) Math.Pow(2 * Math.PI / r.Period, 2)).ToArray
        Return 0
    End Function

    ''' <summary>
    ''' Periods of the selected modal cases with the modal participating mass ratios UX and UY and
    ''' their running sums over the modes of each case (the ETABS 2016 handler's form).
    ''' </summary>
    Public Function ModalPeriod(ByRef NumberResults As Integer, ByRef LoadCase() As String, ByRef StepType() As String, ByRef StepNum() As Double, ByRef Period() As Double,
                                ByRef UX() As Double, ByRef UY() As Double, ByRef SumUX() As Double, ByRef SumUY() As Double) As Integer
        Dim rows = SelectedModes()
        If rows Is Nothing Then Return 1
        NumberResults = rows.Count
        LoadCase = rows.Select(Function(r) r.Case).ToArray
        StepType = rows.Select(Function(r) "Mode").ToArray
        StepNum = rows.Select(Function(r) CDbl(r.Mode)).ToArray
        Period = rows.Select(Function(r) r.Period).ToArray
        UX = rows.Select(Function(r) r.UX).ToArray
        UY = rows.Select(Function(r) r.UY).ToArray
        SumUX = rows.Select(Function(r, i) rows.Take(i + 1).Where(Function(x) Same(x.Case, r.Case)).Sum(Function(x) x.UX)).ToArray
        SumUY = rows.Select(Function(r, i) rows.Take(i + 1).Where(Function(x) Same(x.Case, r.Case)).Sum(Function(x) x.UY)).ToArray
        Return 0
    End Function

    Private Function SelectedModes() As List(Of cModalPeriodData)
        If mModel.Data Is Nothing Then Return Nothing
        Return mModel.Data.Results.ModalPeriod.Where(Function(r) Setup.Cases.Contains(r.Case)).OrderBy(Function(r) r.Case).ThenBy(Function(r) r.Mode).ToList
    End Function
End Class

#End Region

#Region "Model file data"

''' <summary>
''' The model file's JSON, as JavaScriptSerializer fills it. The layout is described at the top of
''' this file.
''' </summary>
Friend Class cModelData
    Public Units As String = "kip_in_F"
    Public GridSystems As New List(Of cGridSysData)
    Public Stories As New List(Of cStoryData)
    Public Materials As New List(Of cMaterialData)
    Public FrameSections As New List(Of cFrameSectionData)
    Public AreaProperties As New List(Of cAreaPropData)
    Public Joints As New List(Of cJointData)
    Public Frames As New List(Of cFrameData)
    Public Areas As New List(Of cAreaData)
    Public Solids As New List(Of cSolidData)
    Public LoadPatterns As New List(Of cNamedData)
    Public LoadCases As New List(Of cLoadCaseData)
    Public Combos As New List(Of cNamedData)
    Public Loads As New cLoadsData
    Public Results As New cResultsData

    Friend Function FindGrid(ByVal inName As String) As cGridSysData
        Return GridSystems.FirstOrDefault(Function(x) Same(x.Name, inName))
    End Function

    Friend Function FindJoint(ByVal inName As String) As cJointData
        Return Joints.FirstOrDefault(Function(x) Same(x.Name, inName))
    End Function

    Friend Function FindFrame(ByVal inName As String) As cFrameData
        Return Frames.FirstOrDefault(Function(x) Same(x.Name, inName))
    End Function

    Friend Function FindArea(ByVal inName As String) As cAreaData
        Return Areas.FirstOrDefault(Function(x) Same(x.Name, inName))
    End Function

    Friend Function FindSection(ByVal inName As String) As cFrameSectionData
        Return FrameSections.FirstOrDefault(Function(x) Same(x.Name, inName))
    End Function

    Friend Function FindAreaProp(ByVal inName As String) As cAreaPropData
        Return AreaProperties.FirstOrDefault(Function(x) Same(x.Name, inName))
    End Function

    Friend Function FindMaterial(ByVal inName As String) As cMaterialData
        Return Materials.FirstOrDefault(Function(x) Same(x.Name, inName))
    End Function

    Friend Function FindCase(ByVal inName As String) As cLoadCaseData
        Return LoadCases.FirstOrDefault(Function(x) Same(x.Name, inName))
    End Function

    ''' <summary>
    ''' Loads on one object (Objects) or on the group "ALL" (Group); Nothing when the object or
    ''' group is unknown or the item type is SelectedObjects.
    ''' </summary>
    Friend Function SelectLoads(ByVal inLoads As List(Of cLoadData), ByVal inName As String, ByVal inItemType As eItemType, ByVal inFrames As Boolean) As List(Of cLoadData)
        Select Case inItemType
            Case eItemType.Objects
                Dim exists As Boolean = If(inFrames, FindFrame(inName) IsNot Nothing, FindJoint(inName) IsNot Nothing)
                If Not exists Then Return Nothing
                Return inLoads.Where(Function(l) Same(l.Item, inName)).ToList
            Case eItemType.Group
                If Not Same(inName, "ALL") Then Return Nothing
                Return inLoads
        End Select
        Return Nothing
    End Function
End Class

Friend Class cNamedData
    Public Name As String = String.Empty
    Public Type As String = "Other"
End Class

Friend Class cGridLineData
    Public Id As String = String.Empty
    Public Ordinate As Double
    Public Visible As Boolean = True
    Public Bubble As String = "End"
End Class

Friend Class cGeneralLineData
    Public Id As String = String.Empty
    Public X1, Y1, X2, Y2 As Double
    Public Visible As Boolean = True
    Public Bubble As String = "End"
End Class

Friend Class cGridSysData
    Public Name As String = String.Empty
    Public Type As String = "Cartesian"
    Public X, Y, Z, RZ, RY, RX As Double
    Public BubbleSize As Double
    Public Color As Integer
    Public StoryRangeIsDefault As Boolean = True
    Public TopStory As String = String.Empty
    Public BottomStory As String = String.Empty
    Public XLines As New List(Of cGridLineData)
    Public YLines As New List(Of cGridLineData)
    Public ZLines As New List(Of cGridLineData)
    Public GeneralLines As New List(Of cGeneralLineData)
End Class

Friend Class cStoryData
    Public Name As String = String.Empty
    Public Elevation As Double
    Public IsMaster As Boolean
    Public SimilarTo As String = String.Empty
    Public SpliceAbove As Boolean
    Public SpliceHeight As Double
End Class

Friend Class cMaterialData
    Public Name As String = String.Empty
    Public Type As String = "Steel"
    Public E, U, A, W, M As Double

    Friend ReadOnly Property MatType As eMatType
        Get
            Return CType([Enum].Parse(GetType(eMatType), Type, True), eMatType)
        End Get
    End Property
End Class

Friend Class cFrameSectionData
    Public Name As String = String.Empty
    Public Type As String = "Rectangular"
    Public Material As String = String.Empty
    Public FileName As String = String.Empty
    Public T3, T2, Tf, Tw, T2b, Tfb, TwF, TwT, TwC As Double
    Public IsTTBeam, Mirror2, Mirror3 As Boolean
    Public Color As Integer
    Public Notes As String = String.Empty
    Public GUID As String = String.Empty
    Public Props As New List(Of Double)
    Public Modifiers As New List(Of Double)

    Friend ReadOnly Property PropType As eFramePropType
        Get
            Return CType([Enum].Parse(GetType(eFramePropType), Type, True), eFramePropType)
        End Get
    End Property

    Friend Sub Common(ByRef outFileName As String, ByRef outMatProp As String, ByRef outColor As Integer, ByRef outNotes As String, ByRef outGUID As String)
        outFileName = FileName : outMatProp = Material : outColor = Color : outNotes = Notes : outGUID = GUID
    End Sub
End Class

Friend Class cLayerData
    Public Name As String = String.Empty
    Public Dist, Thickness, Angle As Double
    Public Type As Integer = 1
    Public IntPoints As Integer = 2
    Public Material As String = String.Empty
    Public S11Type, S22Type, S12Type As Integer
End Class

Friend Class cAreaPropData
    Public Name As String = String.Empty
    Public Kind As String = "Shell"
    Public Type As String = String.Empty
    Public ShellType As String = "ShellThin"
    Public Material As String = String.Empty
    Public Thickness, Bending, Angle, Arc As Double
    Public Incompatible As Boolean = True
    Public DrillingDOF As Boolean
    Public CSys As String = "Global"
    Public Color As Integer
    Public Notes As String = String.Empty
    Public GUID As String = String.Empty
    Public Layers As New List(Of cLayerData)

    Friend ReadOnly Property TypeNumber As Integer
        Get
            Select Case Kind.ToUpperInvariant
                Case "PLANE" : Return 2
                Case "ASOLID" : Return 3
                Case Else : Return 1
            End Select
        End Get
    End Property

    Friend Function Common(ByRef outShellType As eShellType, ByRef outMatProp As String, ByRef outThickness As Double, ByRef outColor As Integer, ByRef outNotes As String, ByRef outGUID As String) As Integer
        outShellType = CType([Enum].Parse(GetType(eShellType), ShellType, True), eShellType)
        outMatProp = Material : outThickness = Thickness : outColor = Color : outNotes = Notes : outGUID = GUID
        Return 0
    End Function
End Class

Friend Class cJointData
    Public Name As String = String.Empty
    Public X, Y, Z As Double
    Public Restraint As New List(Of Boolean)
End Class

Friend Class cFrameData
    Public Name As String = String.Empty
    Public Section As String = String.Empty
    Public Story As String = String.Empty
    Public Point1 As String = String.Empty
    Public Point2 As String = String.Empty
    Public Angle As Double
    Public Advanced As Boolean
    Public CardinalPoint As Integer = 10
    Public Offset1 As New List(Of Double) From {0, 0, 0}
    Public Offset2 As New List(Of Double) From {0, 0, 0}
    Public Mirror2, StiffTransform As Boolean
    Public AutoSelect As String = String.Empty
End Class

Friend Class cAreaData
    Public Name As String = String.Empty
    Public [Property] As String = String.Empty
    Public Points As New List(Of String)
    Public DesignOrientation As String = "Null"
End Class

Friend Class cSolidData
    Public Name As String = String.Empty
    Public Points As New List(Of String)
End Class

Friend Class cLoadCaseData
    Public Name As String = String.Empty
    Public Type As String = "LinearStatic"
    Public SubType As Integer
    Public DesignType As String = "Other"
    Public DesignTypeOption As Integer
    Public Auto As Integer
    Public Status As Integer = 1
End Class

Friend Class cLoadData
    Public Item As String = String.Empty
    Public Pattern As String = String.Empty
    Public Type As Integer = 1
    Public CSys As String = "Global"
    Public Dir As Integer = 10
    Public RD1, RD2, Dist1, Dist2, Val1, Val2 As Double
    Public PatternName As String = String.Empty
    Public LCStep As Integer
    Public U As New List(Of Double) From {0, 0, 0, 0, 0, 0}
End Class

Friend Class cLoadsData
    Public FrameDistributed As New List(Of cLoadData)
    Public FramePoint As New List(Of cLoadData)
    Public FrameTemperature As New List(Of cLoadData)
    Public JointDispl As New List(Of cLoadData)
End Class

Friend Class cJointDisplData
    Public [Case] As String = String.Empty
    Public Point As String = String.Empty
    Public StepType As String = String.Empty
    Public StepNum As Double
    Public U As New List(Of Double) From {0, 0, 0, 0, 0, 0}
End Class

Friend Class cFrameForceData
    Public [Case] As String = String.Empty
    Public Frame As String = String.Empty
    Public Station As Double
    Public StepType As String = String.Empty
    Public StepNum As Double
    Public F As New List(Of Double) From {0, 0, 0, 0, 0, 0}
End Class

Friend Class cModalPeriodData
    Public [Case] As String = String.Empty
    Public Mode As Integer
    Public Period As Double
    Public UX, UY As Double
End Class

Friend Class cResultsData
    Public JointDispl As New List(Of cJointDisplData)
    Public FrameForce As New List(Of cFrameForceData)
    Public ModalPeriod As New List(Of cModalPeriodData)
End Class

Friend Module mNames
    ''' <summary>
    ''' Names are matched without regard to case, as in the hosts.
    ''' </summary>
    Friend Function Same(ByVal inA As String, ByVal inB As String) As Boolean
        Return String.Equals(inA, inB, StringComparison.OrdinalIgnoreCase)
    End Function
End Module

#End Region
