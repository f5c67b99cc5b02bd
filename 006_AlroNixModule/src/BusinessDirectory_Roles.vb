' Persistent XPO link record that pairs one BusinessDirectory with one Role, hidden from
' navigation and not creatable from the UI.
Imports Microsoft.VisualBasic

Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class BusinessDirectory_Roles
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _BusinessDirectory As BusinessDirectory
    ''' <summary>
    ''' Validation runs only in the Save context, so the reference may stay empty while editing but
    ''' blocks committing.
    ''' </summary>
    <RuleRequiredField("BusinessDirectory_Roles - BusinessDirectory", DefaultContexts.Save)> _
    Public Property BusinessDirectory() As BusinessDirectory
        Get
            Return _BusinessDirectory
        End Get
        Set(ByVal value As BusinessDirectory)
            ' SetPropertyValue raises change notification so the session tracks this object as
            ' modified.
            SetPropertyValue("BusinessDirectory", _BusinessDirectory, value)
        End Set
    End Property

    Private _Role As Role
    <RuleRequiredField("BusinessDirectory_Roles - Role", DefaultContexts.Save)> _
    Public Property Role() As Role
        Get
            Return _Role
        End Get
        Set(ByVal value As Role)
            SetPropertyValue("Role", _Role, value)
        End Set
    End Property

End Class
