' Persistent record of a date range (DateFrom to DateTo) that also carries an audit stamp of when
' and by whom it was created. The class attributes keep it out of navigation and out of the UI's
' new-object actions. OnSaving sets the stamp only on the object's first save, from server time
' and the current security user. Both stamp properties are excluded from cloning.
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
Public Class GLCassaOpenClose
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' IsNewObject is true only until the first commit, so later saves keep the original
        ' creation stamp.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The user is reloaded by key into this object's own Session so the stored reference
            ' lives in the same session as this record.
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

#Region "Fields..."
    Private _LiquidAssets As LiquidAssets

    Private _DateFrom As Date
    Private _DateTo As Date
    Private _ObjectCreated As Date
    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
#End Region
#Region "Properties..."
    Public Property DateFrom() As Date
        Get
            Return _DateFrom
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateFrom", _DateFrom, value)
        End Set
    End Property
    Public Property DateTo() As Date
        Get
            Return _DateTo
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateTo", _DateTo, value)
        End Set
    End Property
    ''' <summary>
    ''' NonCloneable keeps a cloned copy from inheriting this stamp; the copy gets its own when it
    ''' is first saved.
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
