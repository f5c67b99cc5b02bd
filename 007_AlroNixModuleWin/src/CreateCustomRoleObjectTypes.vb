' Holds two values together in memory for a view: a security role and a text naming an object
' type. Nothing here is stored, and each setter goes through SetPropertyValue, which writes the
' backing field and raises a property-change notification so bound editors refresh.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.XtraEditors
Imports Microsoft.VisualBasic
Imports System

''' <summary>
''' NonPersistent keeps the class out of the database schema. NavigationItem(False) and
''' CreatableItem(False) keep it off the navigation bar and out of the New menu.
''' </summary>
<DefaultClassOptions()>
<NonPersistent()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class CreateCustomRoleObjectTypes
	Inherits DevExpress.Persistent.BaseImpl.BaseObject
	Public Sub New(ByVal session As DevExpress.Xpo.Session)
		MyBase.New(session)
	End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub
    Private _Role As DevExpress.Persistent.BaseImpl.Role
    Public Property Role() As DevExpress.Persistent.BaseImpl.Role
        Get
            Return _Role
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.Role)
            ' The string passed must match the property name exactly, because it is the name
            ' reported in the change notification.
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.Role)("Role", _Role, value)
        End Set
    End Property

	Private _MissingObjectType As String
	Public Property MissingObjectType() As String
		Get
			Return _MissingObjectType
		End Get
		Set(ByVal value As String)
            SetPropertyValue(Of String)("MissingObjectType", _MissingObjectType, value)
		End Set
	End Property
End Class
