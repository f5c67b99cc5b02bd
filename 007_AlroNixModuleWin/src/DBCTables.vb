' Persists one database table name as an XPO object; the TableName setter goes through
' SetPropertyValue, so the session records the change and writes it on the next commit. The type
' stays out of navigation and the New menu, and DeferredDeletion(False) makes a delete remove the
' row outright instead of marking it deleted.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A database table whose columns DBCColumns lists.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<DeferredDeletion(False)>
Public Class DBCTables
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    <Size(255)>
    Public Property TableName() As String
        Get
            Return _TableName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("TableName", _TableName, value)
        End Set
    End Property
    Private _TableName As String
End Class
