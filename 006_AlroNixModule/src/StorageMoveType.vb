' Pairs a storage with a move type, both required on save, and shows the pair as a caption through
' DisplayName. Year-specific StorageMoveTypeYear records attach to it through an association.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Utils

<DefaultClassOptions(), NavigationItem("StorageStocks"), CreatableItem(False), DefaultProperty("DisplayName")>
Public Class StorageMoveType
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Private _Storage As Storage
    <RuleRequiredField("StorageMoveType-Storage", DefaultContexts.Save)>
    Public Property [Storage]() As Storage
        Get
            Return _Storage
        End Get
        Set(ByVal value As Storage)
            SetPropertyValue("Storage", _Storage, value)
        End Set
    End Property

    Private _MoveType As eMoveType
    <RuleRequiredField("StorageMoveType-MoveType", DefaultContexts.Save)>
    Public Property MoveType() As eMoveType
        Get
            Return _MoveType
        End Get
        Set(ByVal value As eMoveType)
            SetPropertyValue("MoveType", _MoveType, value)
        End Set
    End Property

    ''' <summary>
    ''' Empty when no storage is set. Otherwise it joins the storage short name, the separator " -
    ''' &gt; " and the move type's caption, localized from the Enums\AlroNix.Module.eMoveType node
    ''' and keyed by the enum member name.
    ''' </summary>
    Public ReadOnly Property DisplayName As String
        Get
            If Me.Storage Is Nothing Then Return ""
            Return Me.Storage.ShortName & " - > " & CaptionHelper.GetLocalizedText("Enums\AlroNix.Module.eMoveType", Me.MoveType.ToString)
        End Get
    End Property

    ''' <summary>
    ''' The association is not aggregated, so year records are linked here but not owned or deleted
    ''' with this object.
    ''' </summary>
    <Association("StorageMoveType-StorageMoveTypeYear", GetType(StorageMoveTypeYear))>
    Public ReadOnly Property StorageMoveTypeYear() As XPCollection(Of StorageMoveTypeYear)
        Get
            Return GetCollection(Of StorageMoveTypeYear)("StorageMoveTypeYear")
        End Get
    End Property

End Class
