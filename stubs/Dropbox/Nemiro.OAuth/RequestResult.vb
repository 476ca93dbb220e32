' Stand-in for Nemiro.OAuth's RequestResult: the status code and the JSON body (as a UniValue) of a
' request made with OAuthUtility.PostAsync.

Namespace Global.Nemiro.OAuth

    ''' <summary>
    ''' A JSON body is parsed into a UniValue; any other body is kept as its text.
    ''' </summary>
    Public Class RequestResult

        Private ReadOnly m_StatusCode As Integer
        Private ReadOnly m_Result As UniValue

        Friend Sub New(ByVal statusCode As Integer, ByVal contentType As String, ByVal source As Byte())
            m_StatusCode = statusCode
            Dim strText As String = Encoding.UTF8.GetString(If(source, New Byte() {}))
            If contentType IsNot Nothing AndAlso contentType.StartsWith("application/json") Then
                m_Result = UniValue.ParseJson(strText)
            Else
                m_Result = New UniValue(strText)
            End If
        End Sub

        Public ReadOnly Property StatusCode As Integer
            Get
                Return m_StatusCode
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As UniValue
            Get
                Return m_Result(key)
            End Get
        End Property

        Public ReadOnly Property HasValue As Boolean
            Get
                Return m_Result.HasValue
            End Get
        End Property

        Public Function ContainsKey(ByVal key As String) As Boolean
            Return m_Result.ContainsKey(key)
        End Function

        Public Shared Widening Operator CType(ByVal value As RequestResult) As UniValue
            Return value.m_Result
        End Operator

    End Class

End Namespace
