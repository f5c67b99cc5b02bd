' Persistent XPO business object that holds a short name and an active flag. Its class attributes
' hide it from the navigation menu and from new-item menus.
Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
Public Class DocumentNote
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _ShortName As String
    ''' <summary>
    ''' Size(255) limits the database column for ShortName to 255 characters.
    ''' </summary>
    <Size(255)>
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            ' SetPropertyValue stores the value and raises change notification, so the session
            ' records ShortName as modified and saves it on commit.
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _IsActive As Boolean
    Public Property IsActive As Boolean
        Get
            Return _IsActive
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsActive", _IsActive, value)
        End Set
    End Property

End Class
