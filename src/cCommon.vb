Imports System.Net
Imports System.Web.Script.Serialization

''' <summary>
''' Helpers shared by the forms, the handlers and the cloud managers.
''' </summary>
Public Class cCommon

    ''' <summary>
    ''' True when the ZenleLix cloud server answers. The result is also reported through
    ''' xAppViewer.EventsPublisher, so the status bar's cloud icon follows it.
    ''' </summary>
    Public Shared Function CheckInternetAvailability() As Boolean
        Dim isReachable As Boolean = False
        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create(My.Settings.ZenleLixCloudURL), HttpWebRequest)
            request.Timeout = 5000
            Using response As WebResponse = request.GetResponse()
                isReachable = True
            End Using
        Catch ex As WebException
            ' A server that answers with an error status is still reachable.
            isReachable = ex.Response IsNot Nothing
        Catch ex As Exception
        End Try

        If xAppViewer.EventsPublisher IsNot Nothing Then
            xAppViewer.EventsPublisher.BroadCastCloudConnection(isReachable)
        End If
        Return isReachable
    End Function

    ''' <summary>
    ''' The signed-in account's service for the given storage, or Nothing when the account has none
    ''' or nobody is signed in.
    ''' </summary>
    Public Shared Function GetConfiguredService(inStorage As eCloudStorage) As cAvailableCloudService
        If xAppViewer.UserData Is Nothing OrElse xAppViewer.UserData.AvailableServices Is Nothing Then
            Return Nothing
        End If
        Return xAppViewer.UserData.AvailableServices.Find(Function(s) s.CloudStorage = inStorage)
    End Function

    Public Shared Function ShowMessage(inMessage As String, inCaption As String, inButtons As MessageBoxButtons, inIcon As MessageBoxIcon) As DialogResult
        Return MessageBox.Show(inMessage, inCaption, inButtons, inIcon)
    End Function

    ''' <summary>
    ''' The length limit is raised to its maximum, because a model's geometry and results run past
    ''' the serializer's default of about 2 MB.
    ''' </summary>
    Public Shared Function ConvertToJson(inObj As Object) As String
        Dim serializer As New JavaScriptSerializer
        serializer.MaxJsonLength = Integer.MaxValue
        Return serializer.Serialize(inObj)
    End Function

    ''' <summary>
    ''' Opens the page in the user's browser. Mono on Linux cannot open a URL through
    ''' Process.Start(url) (its shell-open gives up before trying xdg-open), so there xdg-open is run
    ''' with the URL; an address without a scheme gets http://, as Windows' shell gives it.
    ''' </summary>
    Public Shared Sub OpenInBrowser(inUrl As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            If Not inUrl.Contains("://") Then inUrl = "http://" & inUrl
            Process.Start("xdg-open", inUrl)
        Else
            Process.Start(inUrl)
        End If
    End Sub

    Public Shared Function FormatValue(inValue As Double, inDigits As Integer) As Double
        Return Math.Round(inValue, inDigits)
    End Function

End Class
