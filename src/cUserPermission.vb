''' <summary>
''' The permissions that cUserInfo.UserPermissions holds. The cloud server sends none and nothing
''' reads them, so the class has no members.
''' </summary>
Public Class cUserPermission

End Class
