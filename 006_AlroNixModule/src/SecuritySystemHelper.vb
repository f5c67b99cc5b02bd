Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Role checks of users: a user is in a role when one of its Roles has that Name.
''' </summary>
Public Module SecuritySystemHelper

    ''' <summary>True when the user (a User, or any object with a Roles list of named roles) has the role.</summary>
    Public Function IsUserInRole(ByVal user As Object, ByVal roleName As String) As Boolean
        If user Is Nothing OrElse String.IsNullOrEmpty(roleName) Then Return False
        For Each role As Object In user.Roles
            If role IsNot Nothing AndAlso String.Equals(CStr(role.Name), roleName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Function IsUserInRole(ByVal roleName As String, ByVal user As User) As Boolean
        Return IsUserInRole(CObj(user), roleName)
    End Function

    ''' <summary>True when the signed-in user has the role.</summary>
    Public Function IsUserInRoleCurrentUser(ByVal roleName As String) As Boolean
        Return IsUserInRole(SecuritySystem.CurrentUser, roleName)
    End Function
End Module
