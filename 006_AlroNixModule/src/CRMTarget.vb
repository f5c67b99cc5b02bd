' Persisted CRM target record that ties a Contacts entry to a short name, a description and two
' enumerated classifications, stage and type. Each setter goes through SetPropertyValue, which
' stores the value and raises XPO's change notification so the session saves it on commit. CRMTask
' points at one of these records through its CRMTarget reference.
Imports Microsoft.VisualBasic
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

Imports System

<DefaultClassOptions, NavigationItem("CRM")>
Public Class CRMTarget
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _Contacts As Contacts
    Public Property Contacts() As Contacts
        Get
            Return _Contacts
        End Get
        Set(ByVal value As Contacts)
            SetPropertyValue(Of Contacts)(NameOf(Contacts), _Contacts, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(ShortName), _ShortName, value)
        End Set
    End Property

    ''' <summary>
    ''' No Size attribute is declared, so this text uses XPO's default string length, unlike
    ''' CRMResults.Description.
    ''' </summary>
    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(Description), _Description, value)
        End Set
    End Property

    ''' <summary>
    ''' A new record holds the enum's zero value until a stage is assigned; CRMTargetType behaves
    ''' the same way.
    ''' </summary>
    Private _CRMTargetStage As eCRMTargetStage
    Public Property CRMTargetStage() As eCRMTargetStage
        Get
            Return _CRMTargetStage
        End Get
        Set(ByVal value As eCRMTargetStage)
            SetPropertyValue(Of eCRMTargetStage)(NameOf(CRMTargetStage), _CRMTargetStage, value)
        End Set
    End Property

    Private _CRMTargetType As eCRMTargetType
    Public Property CRMTargetType() As eCRMTargetType
        Get
            Return _CRMTargetType
        End Get
        Set(ByVal value As eCRMTargetType)
            SetPropertyValue(Of eCRMTargetType)(NameOf(CRMTargetType), _CRMTargetType, value)
        End Set
    End Property
End Class
