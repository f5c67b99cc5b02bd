' Stores one result note for a CRM task as a persisted record that holds a CRMTask reference and
' free text. CRMTask finds these records by querying for rows whose CRMTask equals itself, so
' setting that reference here is what makes a result show up under a task.
Imports Microsoft.VisualBasic
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

Imports System

<DefaultClassOptions, NavigationItem("CRM")>
Public Class CRMResults
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _CRMTask As CRMTask
    Public Property CRMTask() As CRMTask
        Get
            Return _CRMTask
        End Get
        Set(ByVal value As CRMTask)
            SetPropertyValue(Of CRMTask)(NameOf(CRMTask), _CRMTask, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Unlimited size removes XPO's default string column length cap, so long descriptions are
    ''' stored whole.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(Description), _Description, value)
        End Set
    End Property
End Class
