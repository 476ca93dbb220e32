''' <summary>
''' Holds the text for the program's status, prompt and error messages so that callers can share one
''' wording, such as FailedToDeleteModel and ModelAlreadyDeleted used by the Dropbox manager. Most
''' entries are Const, and their values are built into each caller when it is compiled. The entries
''' at the end are Shared fields and can be reassigned at run time. MultipleInstancesOfApp is
''' formatted from xAppViewer.AppType when the class's shared fields are initialized, so it keeps
''' that value even if AppType changes later.
''' </summary>
Public Class xMessages
    Public Const IncompleteParams As String = "Incomplete or invalid parameters. Application cannot start."
    Public Const UnknownError As String = "Unknown error occurred. Application cannot start."
    Public Const ModelAlreadyExist As String = "A model with this name already exists. Do you want to overwrite it?"
    Public Const AnotherInstance As String = "Another instance of this application is already running on this computer. Please close it before launching a new instance."
    Public Const LimitedConnectivity As String = "Limited or no connectivity. Please check the internet connection."
    Public Const UserNameMissing As String = "Please enter your user name."
    Public Const PasswordMissing As String = "Please enter your password."
    Public Const FailedToLogin As String = "Failed to log in."
    Public Const UnconfiguredDropBox As String = "Dropbox is not configured with your ZENLELIX Cloud account. Visit ZenleLix Cloud (https://portal.example/) and configure your account to continue."
    Public Const UnconfiguredZENLELIXCloud As String = "ZENLELIX Cloud Storage is not configured with your ZENLELIX Cloud account. Visit ZenleLix Cloud (https://portal.example/) and configure your account to continue."
    Public Const ConnectingDropBox As String = "Connecting to Dropbox..."
    Public Const DownloadingModels As String = "Downloading Models..."
    Public Const ConnectingZENLELIXCloud As String = "Connecting to ZENLELIXCloud..."
    Public Const InvalidDropBoxToken As String = "Invalid Dropbox credentials. Visit ZenleLix Cloud (https://portal.example/) and reconfigure your Dropbox account to continue. Application will exit now."
    Public Const ConnectedDropBox As String = "Connected to Dropbox."
    Public Const ErrorConnectingDropBox As String = "Error occurred while connecting Dropbox."
    Public Const NoModelFound As String = "No model found."
    Public Const Uploading As String = "Uploading..."
    Public Const ConfirmDelete As String = "Are you sure you want to delete this model?"
    Public Const DeletingModel As String = "Deleting the model..."
    Public Const ModelDeleted As String = "Model deleted."
    Public Const FailedToDeleteModel As String = "Could not delete the model."
    Public Const ChangeViewList As String = "List view"
    Public Const ChangeViewGrid As String = "Grid view"
    Public Const PreparingModel As String = "Preparing the model..."
    Public Const FailedToExtractData As String = "Could not extract data."
    Public Const UserTerminatedProcess As String = "User terminated the process. "
    Public Const ProcessCompleted As String = "Process completed."
    Public Const ErroOccurredDuringAuthentication As String = "Error occurred while authenticating."
    Public Const ModelAlreadyDeleted As String = "Model has already been deleted."
    Public Const UnsavedModel As String = "Model is not saved. Please save the model and try again later."
    Public Const ModelNotFound As String = "Model does not exist."
    Public Const OutOfMemory As String = "System ran out of application memory."
    Public Const FailedToInitializeModel As String = "Could not initialize the new model. Please try again later."
    Public Const OpenModel As String = "Opening the model..."
    Public Const FailedToOpenModel As String = "Could not open the model. Please try again later."
    Public Const StartingDataExtraction As String = "Starting data extraction..."
    Public Const UserCanceled As String = "User terminated the process."
    Public Const ErrorWhileProcessing As String = "Error occurred while processing the model. Please try again later."
    Public Const ExtractingGeometry As String = "Extracting model geometry..."
    Public Const FailedToExtractGrid As String = "Could not extract grid system."
    Public Const ModelExtractionComplete As String = "Model extraction completed."
    Public Const SavingModelGeometry As String = "Saving model geometry..."
    Public Const ExtractingStories As String = "Extracting stories..."
    Public Const TotalStories As String = "Total stories"
    Public Const FailedToExtractStories As String = "Could not extract story data. Please try again later."
    Public Const ExtractingPoints As String = "Extracting joints..."
    Public Const TotalPoints As String = "Total joints"
    Public Const FailedToExtractPoints As String = "Could not extract joints. Please try again later."
    Public Const ExtractingFrames As String = "Extracting frames..."
    Public Const FailedExtractingFrames As String = "Could not extract frames related data. Please try again later."
    Public Const TotalAreasObjects As String = "Total Shells"
    Public Const ExtractingAreaObject As String = "Extracting shells..."
    Public Const FailedExtractingArea As String = "Could not extract shells. Please try again later."
    Public Const PopulatingStories As String = "Populating story information."
    Public Const FailedExtractingStoryData As String = "Could not extract story data. Please try again later."
    Public Const StartResultExtraction As String = "Starting results extraction..."
    Public Const ExtractResultForLoadCase As String = "Extracting results for load case"
    Public Const ErrorInForcesResult As String = "Error occurred while extracting results for forces. Please try again later."
    Public Const SavingModelResult As String = "Saving results for model..."
    Public Const ResultExtractionCompleted As String = "Model results extraction completed."
    Public Const FailedExtractingResults As String = "Could not extract results for model. Please try again later."
    Public Const ResultNotUploaded As String = "Could not extract results. Results will be not be uploaded to the cloud."
    Public Const OptionsError As String = "Error occurred while initializing options. Please try again later."
    Public Const NotEnoughSpace As String = "Model cannot be uploaded. Your Dropbox is almost full. Please free up some space and try again later."
    Public Const UploadingModel As String = "Uploading model to cloud."
    Public Const UnableToConnectETABS As String = "Unable to connect with ETABS. Please try again later."
    Public Const FinlazingFrameData As String = "Finalizing the frame data. It may take a while. Please wait."
    Public Const ContactZenleLixETABS As String = "Please contact ZenleLix. You may send the ETABS model and the log files to ZenleLix in identifying the problem."
    Public Const ExtractingSolids As String = "Extracting Solids..."
    Public Const TotalSolids As String = "Total Solids"
    Public Const UnableToConnectSAP As String = "Unable to connect with SAP2000. Please try again later."
    Public Const ContactZenleLixSAP2000 As String = "Please contact ZenleLix. You may send the SAP2000 model and the log files to ZenleLix in identifying the problem."

    Public Shared MultipleInstancesOfApp As String = String.Format("Multiple instances of {0} are running. Kindly close other instances and try again.", xAppViewer.AppType.ToString)
    Public Shared FailedToFindApp As String = "Could not find the supported versions of ETABS on this computer. Model cannot be processed."
    Public Shared FailedToStartETABS As String = "Could not start ETABS. Please try again later."
    Public Shared FailedToConnectETABS As String = "Could not connect to ETABS. Please try again later"

    Public Shared FailedToFindSAP2000 As String = "Could not find the supported versions of SAP2000 on this computer. Model cannot be processed."
    Public Shared FailedToStartSAP2000 As String = "Could not start SAP2000. Please try again later."
    Public Shared FailedToConnectSAP2000 As String = "Could not connect to SAP2000. Please try again later."
End Class
