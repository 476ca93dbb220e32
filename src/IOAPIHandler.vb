''' <summary>
''' One host API version's data extraction. xAppViewer picks the implementation from the installed
''' host version and calls StartDataExtraction once per upload.
''' </summary>
Public Interface IOAPIHandler
    Function StartDataExtraction(inThreadParam As cLaunchParam) As cStatusLog
End Interface
