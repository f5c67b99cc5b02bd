' Persists a named group as an XPO business object and exposes the ImmovablesCostRecordGroup
' objects linked to it through a one-to-many association. The attributes keep it out of navigation
' and the New action.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.BaseImpl
Imports System.Data.SqlClient
''' <summary>
''' Named top-level group holding ImmovablesCostRecordGroup objects.
''' </summary>
<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class ImmovablesCostRecordMainGroup
    Inherits BaseObject

    Private _GroupName As String

    ''' <summary>
    ''' XPO calls this constructor both to create and to load objects, binding each instance to the
    ''' given session.
    ''' </summary>
    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' This runs only for newly created objects, not for ones loaded from storage.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    Public Property GroupName As String
        Get
            Return _GroupName
        End Get
        Set(ByVal value As String)
            ' Going through SetPropertyValue raises change notification, so the session records
            ' the edit and saves it.
            SetPropertyValue(Of String)("GroupName", _GroupName, value)
        End Set
    End Property

    ''' <summary>
    ''' Collection side of the association. The name passed to GetCollection must equal the property
    ''' name.
    ''' </summary>
    <VisibleInListView(False)>
    <Association("ImmovablesCostRecordMainGroup-ImmovablesCostRecordGroup", GetType(ImmovablesCostRecordGroup))>
    Public ReadOnly Property ImmovablesCostRecordGroup As XPCollection(Of ImmovablesCostRecordGroup)
        Get
            ' XPO fills this collection from the association and keeps both sides linked when
            ' items are added or removed.
            Return GetCollection(Of ImmovablesCostRecordGroup)("ImmovablesCostRecordGroup")
        End Get
    End Property
End Class
