''' <summary>
''' Describes one stored model by an identifier, a name and a path, all strings, plus a DateModified
''' timestamp. Each property only reads or writes its private field, so the strings stay Nothing and
''' the date stays DateTime.MinValue until assigned.
''' </summary>
Public Class cCloudModelInfo

    Property ModelID() As String
        Get
            Return m_ModelID
        End Get
        Set(ByVal value As String)
            m_ModelID = value
        End Set
    End Property
    Private m_ModelID As String

    Property ModelName() As String
        Get
            Return m_ModelName
        End Get
        Set(ByVal value As String)
            m_ModelName = value
        End Set
    End Property
    Private m_ModelName As String

    Property ModelPath() As String
        Get
            Return m_ModelPath
        End Get
        Set(ByVal value As String)
            m_ModelPath = value
        End Set
    End Property
    Private m_ModelPath As String

    Property DateModified() As DateTime
        Get
            Return m_DateModified
        End Get
        Set(ByVal value As DateTime)
            m_DateModified = value
        End Set
    End Property
    Private m_DateModified As DateTime
End Class
