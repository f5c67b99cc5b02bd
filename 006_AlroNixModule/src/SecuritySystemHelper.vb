Imports DevExpress.ExpressApp

''' <summary>
''' Role checks by role name: whether a user (or the logged-on user) has a role of that name among
''' its Roles.
''' </summary>
Public NotInheritable Class SecuritySystemHelper
    Private Sub New()
    End Sub

    Public Shared Function IsUserInRole(ByVal user As Object, ByVal roleName As String) As Boolean
        If user Is Nothing OrElse String.IsNullOrEmpty(roleName) Then Return False
        For Each role As Object In user.Roles
            If role IsNot Nothing AndAlso String.Equals(CStr(role.Name), roleName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Shared Function IsUserInRole(ByVal roleName As String, ByVal user As Object) As Boolean
        Return IsUserInRole(user, roleName)
    End Function

    Public Shared Function IsUserInRoleCurrentUser(ByVal roleName As String) As Boolean
        Return IsUserInRole(SecuritySystem.CurrentUser, roleName)
    End Function
End Class
