''' <summary>
''' Pairs an ID string with a Successful flag, each a plain property over a private field;
''' Successful is False and ID is Nothing until set.
''' </summary>
Public Class cReturnInfo
Public Property ID() As String
        Get
            Return m_ID
        End Get
        Set(ByVal value As String)
            m_ID = value
        End Set
    End Property
    Private m_ID As String
    Public Property Successful() As Boolean
        Get
            Return m_Successful
        End Get
        Set(ByVal value As Boolean)
            m_Successful = value
        End Set
    End Property
    Private m_Successful As Boolean

End Class
