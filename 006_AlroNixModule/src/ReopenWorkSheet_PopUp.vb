' Holds the reason type and free-text description entered for reopening a work sheet, in an object
' that lives in a Session but is never written to the database; every setter goes through
' SetPropertyValue so the bound form sees each change.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Input form of WorkSheet_VC.aReopenWorkSheet: the reason type (required by the action) and the
''' description of a work sheet's reopening. Never stored.
''' </summary>
<DefaultClassOptions(), NonPersistent(), NavigationItem(False), CreatableItem(False)>
Public Class ReopenWorkSheet_PopUp
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _WorkSheet_ReopenReason_Type As WorkSheet_ReopenReason_Type
    Public Property WorkSheet_ReopenReason_Type() As WorkSheet_ReopenReason_Type
        Get
            Return _WorkSheet_ReopenReason_Type
        End Get
        Set(ByVal value As WorkSheet_ReopenReason_Type)
            ' SetPropertyValue assigns the field and raises a change notification only when the
            ' value actually differs, so bindings and validation react to a new reason.
            SetPropertyValue(Of WorkSheet_ReopenReason_Type)("WorkSheet_ReopenReason_Type", _WorkSheet_ReopenReason_Type, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Unlimited size removes the default string length cap, so a long description is kept whole.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property
End Class
