'Global data

''' <summary>
''' The host program whose models are uploaded. fAppChooser sets it before xAppViewer is created.
''' </summary>
Public Enum eApp
    ETABS = 0
    SAP2000 = 1
End Enum

''' <summary>
''' STANDALONE is the default: the program starts the host itself from the installed version.
''' </summary>
Public Enum eAppMode
    STANDALONE = 0
    REMOTE = 1
    INTEGRATED = 2
End Enum

Public Enum eCloudStorage
    None = 0
    Dropbox = 1
    GoogleDrive = 2
    OneDrive = 3
    ZENLELIXCloud = 4
End Enum

Public Enum eViewType
    Grid = 0
    List = 1
End Enum

Public Enum eExceptionActions
    AddToLog = 0
    ShowMessage = 1
    ShowMessageAndLog = 2
End Enum

Public Enum eExceptionLevels
    None = 0
    Information = 1
    Serious = 2
    Fatal = 3
End Enum

Public Enum eLogType
    Debug = 0
    Info = 1
    Warn = 2
    [Error] = 3
    Fatal = 4
End Enum

''' <summary>
''' The values index the six counters in cStatusLog.FinalOutCome, so each stays within 0 to 5.
''' </summary>
Public Enum eMessageType
    OK = 0
    Warning = 1
    CricalError = 2
    UserActionCrical = 3
End Enum

''' <summary>
''' The extraction steps shown as rows in fProgressControl.
''' </summary>
Public Enum eGeometry
    GRIDS = 0
    STORY = 1
    STORYINFO = 2
    Joints = 3
    FRAMES = 4
    AREAOBJECTS = 5
    Solids = 6
    RESULTS = 7
End Enum

Public Enum eSectionTypes
    NotAvailable = 0
    I = 1
    Channel = 2
    T = 3
    Angle = 4
    Box = 5
    Pipe = 6
    Rectangular = 7
    Circle = 8
    ConcreteTee = 9
    Concrete_L = 10
    Variable = 11
End Enum

Public Enum eGridSystemType
    Cartesian = 0
    Cylindrical = 1
End Enum

''' <summary>
''' Each member name is the name of a result file, without ".txt", that cResultsIO reads.
''' </summary>
Public Enum eResultType
    JointDisplacement = 0
    AxialForces = 1
    Torsion = 2
    Shear2 = 3
    Shear3 = 4
    Moment2 = 5
    Moment3 = 6
    ResultsSummary = 7
End Enum
