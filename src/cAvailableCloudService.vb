''' <summary>
''' One cloud storage configured with the signed-in account: which storage it is and the access
''' token the program passes to that storage. cCommon.GetConfiguredService picks one of these from
''' xAppViewer.UserData.AvailableServices.
''' </summary>
Public Class cAvailableCloudService

    ''' <summary>
    ''' The storage this service stands for. In the server's JSON it may come as the member name
    ''' ("Dropbox") or as its number; JavaScriptSerializer reads both.
    ''' </summary>
    Public Property CloudStorage() As eCloudStorage
        Get
            Return m_CloudStorage
        End Get
        Set(ByVal value As eCloudStorage)
            m_CloudStorage = value
        End Set
    End Property
    Private m_CloudStorage As eCloudStorage = eCloudStorage.None

    ''' <summary>
    ''' The access token of the storage account, e.g. the Dropbox token. Nothing or empty means the
    ''' storage is listed but not connected.
    ''' </summary>
    Public Property CliendToken() As String
        Get
            Return m_CliendToken
        End Get
        Set(ByVal value As String)
            m_CliendToken = value
        End Set
    End Property
    Private m_CliendToken As String

End Class
