''' <summary>
''' The cloud server's answer to a sign-in, read from its JSON reply by cCloudServerManager. The
''' property names are the JSON member names.
''' </summary>
Public Class cAuthResponse

    ''' <summary>
    ''' True only when the server accepted the user name and password.
    ''' </summary>
    Public Property isValidated() As Boolean
        Get
            Return m_isValidated
        End Get
        Set(ByVal value As Boolean)
            m_isValidated = value
        End Set
    End Property
    Private m_isValidated As Boolean = False

    ''' <summary>
    ''' The server's message when the sign-in is not validated; fSignInPage shows it as given.
    ''' </summary>
    Public Property ZenleLixError() As String
        Get
            Return m_ZenleLixError
        End Get
        Set(ByVal value As String)
            m_ZenleLixError = value
        End Set
    End Property
    Private m_ZenleLixError As String

    ''' <summary>
    ''' The signed-in user. Nothing when the sign-in is not validated.
    ''' </summary>
    Public Property UserInfo() As cUserInfo
        Get
            Return m_UserInfo
        End Get
        Set(ByVal value As cUserInfo)
            m_UserInfo = value
        End Set
    End Property
    Private m_UserInfo As cUserInfo

    ''' <summary>
    ''' The cloud storages configured with the account. Starts empty, so an account without any
    ''' storage, or a reply without the member, gives an empty list rather than Nothing.
    ''' </summary>
    Public Property AvailableServices() As List(Of cAvailableCloudService)
        Get
            Return m_AvailableServices
        End Get
        Set(ByVal value As List(Of cAvailableCloudService))
            m_AvailableServices = value
        End Set
    End Property
    Private m_AvailableServices As New List(Of cAvailableCloudService)

End Class
