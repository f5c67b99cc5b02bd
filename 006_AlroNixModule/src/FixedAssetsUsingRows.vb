' Persists one line of a FixedAssetsUsingHeader, linking a FixedAssets record to that header
' through a two-way XPO association. On the first save, OnSaving stamps ObjectCreated and
' UserCreated the same way the header does, so each row carries its own creation time and user.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Editors
<CreatableItem(False)>
<DefaultClassOptions()>
<NavigationItem(False)>
Public Class FixedAssetsUsingRows
    Inherits BaseObject
    Private _FixedAssetsUsingHeader As FixedAssetsUsingHeader
    ''' <summary>
    ''' The association name must match the one on FixedAssetsUsingHeader.FixedAssetsUsingRows.
    ''' Setting this property moves the row into the new header's collection and out of the previous
    ''' one.
    ''' </summary>
    <Association("FixedAssetsUsingHeader-FixedAssetsUsingRows", GetType(FixedAssetsUsingHeader))>
    Public Property FixedAssetsUsingHeader() As FixedAssetsUsingHeader
        Get
            Return _FixedAssetsUsingHeader
        End Get
        Set(value As FixedAssetsUsingHeader)
            SetPropertyValue("FixedAssetsUsingHeader", _FixedAssetsUsingHeader, value)
        End Set
    End Property
    Private _FixedAssets As FixedAssets
    Public Property FixedAssets() As FixedAssets
        Get
            Return _FixedAssets
        End Get
        Set(value As FixedAssets)
            SetPropertyValue("FixedAssets", _FixedAssets, value)
        End Set
    End Property
    Private _ObjectCreated As Date
    <NonCloneable>
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _UserCreated As User
    <NonCloneable>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Initialize properties default values here.
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Only new rows are stamped. The user is reloaded by key into this Session so that the
        ' reference belongs to the session doing the save.
        If (Not Session.IsNewObject(Me)) Then

        Else
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
            Me.UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
        End If
    End Sub
End Class
