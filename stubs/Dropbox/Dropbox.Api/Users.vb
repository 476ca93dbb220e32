' Stand-in for Dropbox.Api's Users namespace: Users.BeginGetCurrentAccount/EndGetCurrentAccount and
' Users.GetSpaceUsageAsync, with the Account and SpaceUsage they return, read from the endpoint's
' users/get_current_account and users/get_space_usage answers.

Namespace Global.Dropbox.Api.Users

    Public Class Account

        Private ReadOnly m_AccountId As String

        Friend Sub New(ByVal accountId As String)
            m_AccountId = accountId
        End Sub

        Public ReadOnly Property AccountId As String
            Get
                Return m_AccountId
            End Get
        End Property

    End Class

    ''' <summary>Bytes used by the account and its allocation.</summary>
    Public Class SpaceUsage

        Private ReadOnly m_Used As ULong
        Private ReadOnly m_Allocation As SpaceAllocation

        Friend Sub New(ByVal used As ULong, ByVal allocation As SpaceAllocation)
            m_Used = used
            m_Allocation = allocation
        End Sub

        Public ReadOnly Property Used As ULong
            Get
                Return m_Used
            End Get
        End Property

        Public ReadOnly Property Allocation As SpaceAllocation
            Get
                Return m_Allocation
            End Get
        End Property

    End Class

    ''' <summary>An individual allocation (AsIndividual.Value.Allocated); AsIndividual is Nothing for any other kind.</summary>
    Public Class SpaceAllocation

        Private ReadOnly m_Individual As Individual

        Friend Sub New(ByVal individual As Individual)
            m_Individual = individual
        End Sub

        Public ReadOnly Property AsIndividual As Individual
            Get
                Return m_Individual
            End Get
        End Property

        Public Class Individual

            Private ReadOnly m_Value As IndividualSpaceAllocation

            Friend Sub New(ByVal value As IndividualSpaceAllocation)
                m_Value = value
            End Sub

            Public ReadOnly Property Value As IndividualSpaceAllocation
                Get
                    Return m_Value
                End Get
            End Property

        End Class

    End Class

    Public Class IndividualSpaceAllocation

        Private ReadOnly m_Allocated As ULong

        Friend Sub New(ByVal allocated As ULong)
            m_Allocated = allocated
        End Sub

        Public ReadOnly Property Allocated As ULong
            Get
                Return m_Allocated
            End Get
        End Property

    End Class

End Namespace

Namespace Global.Dropbox.Api.Users.Routes

    ''' <summary>The Users routes of a DropboxClient. The calls run on a worker thread (Task), as the real ones do.</summary>
    Public Class UsersUserRoutes

        Private ReadOnly m_Client As DropboxClient

        Friend Sub New(ByVal client As DropboxClient)
            m_Client = client
        End Sub

        ''' <summary>Starts users/get_current_account; callback, if given, runs on the worker thread when it ends.</summary>
        Public Function BeginGetCurrentAccount(ByVal callback As AsyncCallback, ByVal callbackState As Object) As IAsyncResult
            Dim oTask As Task(Of Account) = Task.Factory.StartNew(Function(state As Object) GetCurrentAccount(), callbackState)
            If callback IsNot Nothing Then
                oTask.ContinueWith(Sub(t) callback(t))
            End If
            Return oTask
        End Function

        ''' <summary>Waits for the account; an AuthException or ApiException is thrown as it is, not wrapped.</summary>
        Public Function EndGetCurrentAccount(ByVal asyncResult As IAsyncResult) As Account
            Dim oTask As Task(Of Account) = TryCast(asyncResult, Task(Of Account))
            If oTask Is Nothing Then Throw New InvalidOperationException()
            Try
                Return oTask.Result
            Catch ex As AggregateException
                Throw ex.InnerException
            End Try
        End Function

        Public Function GetSpaceUsageAsync() As Task(Of SpaceUsage)
            Return Task.Run(
                Function()
                    Dim oReply = m_Client.Request("https://api.dropboxapi.com/2/users/get_space_usage", Nothing, False)
                    Dim dUsage As Dictionary(Of String, Object) = DropboxClient.ParseJson(oReply.Body)
                    Dim dAllocation As Dictionary(Of String, Object) = DirectCast(dUsage("allocation"), Dictionary(Of String, Object))
                    Dim oIndividual As SpaceAllocation.Individual = Nothing
                    ' Only an allocation tagged individual is kept, so any other tag leaves
                    ' AsIndividual as Nothing; this stub's SpaceAllocation offers no team view,
                    ' unlike Dropbox.Api, whose SpaceAllocation also has AsTeam for team
                    ' allocations.
                    If CStr(dAllocation(".tag")) = "individual" Then
                        oIndividual = New SpaceAllocation.Individual(New IndividualSpaceAllocation(Convert.ToUInt64(dAllocation("allocated"))))
                    End If
                    Return New SpaceUsage(Convert.ToUInt64(dUsage("used")), New SpaceAllocation(oIndividual))
                End Function)
        End Function

        Private Function GetCurrentAccount() As Account
            Dim oReply = m_Client.Request("https://api.dropboxapi.com/2/users/get_current_account", Nothing, False)
            Return New Account(CStr(DropboxClient.ParseJson(oReply.Body)("account_id")))
        End Function

    End Class

End Namespace
