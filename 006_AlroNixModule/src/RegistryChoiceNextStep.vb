' Records a chosen next workflow step for a registry, together with the person responsible and a
' free-text description. Choosing a step fills HRPerson from the step's responsible person. If the
' step has none, it falls back to the registry header's responsible person. The step lookup is
' limited to the workflow of the registry's type.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class RegistryChoiceNextStep
    Inherits BaseObject

    Private _RegistryHeader As RegistryHeader
    Private _HRPerson As HRPerson
    Private _WorkflowSystemSteps As WorkflowSystemSteps
    Private _Description As String

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Property RegistryHeader As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(ByVal value As RegistryHeader)
            SetPropertyValue("RegistryHeader", _RegistryHeader, value)
        End Set
    End Property
    Public Property HRPerson As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue("HRPerson", _HRPerson, value)
        End Set
    End Property
    <DataSourceCriteria("WorkflowSystem = '@This.RegistryHeader.RegistryType.WorkflowSystem'"), ImmediatePostData(True)>
    Public Property WorkflowSystemSteps As WorkflowSystemSteps
        Get
            Return _WorkflowSystemSteps
        End Get
        Set(ByVal value As WorkflowSystemSteps)
            SetPropertyValue("WorkflowSystemSteps", _WorkflowSystemSteps, value)
            ' The fill-in runs only on edits. It is skipped while XPO loads or saves objects, so a
            ' stored HRPerson is not replaced by the step's current responsible person.
            ' ImmediatePostData makes the UI post the step at once, so the new HRPerson appears
            ' straight away.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And Not WorkflowSystemSteps Is Nothing Then
                If Not Me.WorkflowSystemSteps.HRResponsible Is Nothing Then
                    HRPerson = WorkflowSystemSteps.HRResponsible
                Else
                    ' This branch reads RegistryHeader, so RegistryHeader must already be set when
                    ' a step without a responsible person is chosen.
                    HRPerson = Me.RegistryHeader.HRResponsible
                End If
            End If
        End Set
    End Property
    <Size(-1)>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property
End Class
