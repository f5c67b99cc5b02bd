' Persistent record with a closing date and creator stamps. StorageInRowsByDate lines point to it,
' which groups their quantities and amounts under one date.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<DeferredDeletion(False)>
Public Class StorageByDate
    Inherits BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _DateClose As Date
    Public Property DateClose() As Date
        Get
            Return _DateClose
        End Get
        Set(value As Date)
            SetPropertyValue(Of Date)("DateClose", _DateClose, value)
        End Set
    End Property

    Private _UserCreated As User
    ''' <summary>
    ''' NonCloneable stops the creator and the creation time from being copied when the object is
    ''' cloned, so a clone needs its own stamps.
    ''' </summary>
    <NonCloneable()>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    <NonCloneable()>
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue(Of Date)("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property



End Class
