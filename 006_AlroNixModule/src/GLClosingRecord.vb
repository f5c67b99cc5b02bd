' Persistent record that holds only an audit stamp of its creation time and creating user, and is
' hidden from navigation and from the UI's new-object actions. OnSaving fills both values once, on
' the first save, using server time and the current security user.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System.Drawing

Imports DevExpress.Data.SqlClient
Imports DevExpress.Data
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class GLClosingRecord
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Guarded so the stamp is written on the first save only and later edits never overwrite
        ' it.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

#Region "Fields..."
    Private _ObjectCreated As Date
    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
#End Region
#Region "Properties..."
    ''' <summary>
    ''' NonCloneable keeps a copy from inheriting this stamp; the copy gets its own when first
    ''' saved.
    ''' </summary>
    <NonCloneable()> _
Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    <NonCloneable()> _
Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.User)("UserCreated", _UserCreated, value)
        End Set
    End Property

#End Region

End Class
