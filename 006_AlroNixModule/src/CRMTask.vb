' Extends the framework's built-in Task with a CRM task type and a CRM target, and exposes the
' CRMResults records that point back at it. Only the CRMResults side stores the link, so the task
' finds its results by query rather than through an association.
Imports Microsoft.VisualBasic
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

Imports System

<DefaultClassOptions, NavigationItem("CRM")>
Public Class CRMTask
    Inherits DevExpress.Persistent.BaseImpl.Task
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _CRMTaskType As CRMTaskType
    Public Property CRMTaskType() As CRMTaskType
        Get
            Return _CRMTaskType
        End Get
        Set(ByVal value As CRMTaskType)
            SetPropertyValue(Of CRMTaskType)(NameOf(CRMTaskType), _CRMTaskType, value)
        End Set
    End Property

    Private _CRMTarget As CRMTarget
    Public Property CRMTarget() As CRMTarget
        Get
            Return _CRMTarget
        End Get
        Set(ByVal value As CRMTarget)
            SetPropertyValue(Of CRMTarget)(NameOf(CRMTarget), _CRMTarget, value)
        End Set
    End Property

    <VisibleInListView(False)>
    Public ReadOnly Property CRMResults() As XPCollection
        Get
            ' Builds a new collection on every read, filtered to CRMResults whose CRMTask is this
            ' object, so each access runs its own query.
            Return New XPCollection(Session, GetType(CRMResults), DevExpress.Data.Filtering.CriteriaOperator.Parse("CRMTask=?", Me))
        End Get
    End Property
End Class
