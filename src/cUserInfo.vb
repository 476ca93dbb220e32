''' <summary>
''' Holds one user's account and session data: UserID, Password, SessionID, Username and Name
''' strings, plus a UserPermissions value of type cUserPermission. Each property only reads or
''' writes its private backing field, with no validation, trimming or change notification. The
''' object therefore carries exactly what was last assigned; the strings stay Nothing until set, and
''' the password is kept as the plain string given.
''' </summary>
Public Class cUserInfo

    Public Property UserID() As String
        Get
            Return m_UserID
        End Get
        Set(ByVal value As String)
            m_UserID = value
        End Set
    End Property
    Private m_UserID As String

    Public Property Password() As String
        Get
            Return m_Password
        End Get
        Set(ByVal value As String)
            m_Password = value
        End Set
    End Property
    Private m_Password As String

    Private m_SessionID As String
    Public Property SessionID() As String
        Get
            Return m_SessionID
        End Get
        Set(ByVal value As String)
            m_SessionID = value
        End Set
    End Property


    Public Property Username() As String
        Get
            Return m_Username
        End Get
        Set(ByVal value As String)
            m_Username = value
        End Set
    End Property
    Private m_Username As String

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
    Private m_Name As String

   Public Property UserPermissions() As cUserPermission
        Get
            Return m_UserPermissions
        End Get
        Set(ByVal value As cUserPermission)
            m_UserPermissions = value
        End Set
    End Property
    Private m_UserPermissions As cUserPermission

End Class
