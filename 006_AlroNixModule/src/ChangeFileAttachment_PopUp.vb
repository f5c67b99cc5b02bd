' Holds, only in memory, replacement values for file attachment records, each paired with its own
' Boolean switch: a documentation Status and two text values, RowGroup1 and RowGroup2. Because the
' class is non-persistent, its instances are never written to the database and disappear with
' their session. Each setter goes through SetPropertyValue, which stores the field and raises the
' change notification that bound editors rely on. Nothing in the class ties a switch to its value,
' so reading each pair together is left to the code that uses the object.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System.Reflection

''' <summary>
''' CreatableItem(False) and NavigationItem(False) keep this type out of the New menu and the
''' navigation tree, so users cannot start it from either place.
''' </summary>
<DefaultClassOptions, NonPersistent, CreatableItem(False), NavigationItem(False)> _
Public Class ChangeFileAttachment_PopUp
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

#Region "Fields"
    Private _Status As eProductsDocumentationStatus 
    Public Property Status As eProductsDocumentationStatus 
        Get
            Return _Status
        End Get
        Set(value As eProductsDocumentationStatus)
            SetPropertyValue(Of eProductsDocumentationStatus)("Status", _Status, value)
        End Set
    End Property


    Private _RowGroup1 As String
    Public Property RowGroup1 As String
        Get
            Return _RowGroup1
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("RowGroup1", _RowGroup1, value)
        End Set
    End Property
    Private _RowGroup2 As String
    Public Property RowGroup2 As String
        Get
            Return _RowGroup2
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("RowGroup2", _RowGroup2, value)
        End Set
    End Property

    Private _ChangeStatus As Boolean
    Public Property ChangeStatus As Boolean
        Get
            Return _ChangeStatus
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("ChangeStatus", _ChangeStatus, value)
        End Set
    End Property

    Private _ChangeRowGroup1 As Boolean
    Public Property ChangeRowGroup1 As Boolean
        Get
            Return _ChangeRowGroup1
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("ChangeRowGroup1", _ChangeRowGroup1, value)
        End Set
    End Property
    Private _ChangeRowGroup2 As Boolean
    Public Property ChangeRowGroup2 As Boolean
        Get
            Return _ChangeRowGroup2
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("ChangeRowGroup2", _ChangeRowGroup2, value)
        End Set
    End Property
#End Region
End Class
