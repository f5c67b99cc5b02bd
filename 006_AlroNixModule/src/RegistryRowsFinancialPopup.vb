' Non-persistent dialog object that collects VAT, a workflow step, a responsible HR person and a
' description for a registry header. The three references are required in the DialogOk_Contexts
' validation context. The hidden RegistryHeader must be set first: it limits the step list to its
' registry type's workflow system and supplies the fallback HR person when a step is chosen.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.Validation

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), NonPersistent()>
Public Class RegistryRowsFinancialPopup
    Inherits DevExpress.Persistent.BaseImpl.BaseObject
    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _RegistryHeader As RegistryHeader
    <Browsable(False)>
    Public Property RegistryHeader As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(Value As RegistryHeader)
            SetPropertyValue(Of RegistryHeader)("RegistryHeader", _RegistryHeader, Value)
        End Set
    End Property
    Private _VAT As VAT
    <RuleRequiredField("RegistryRowsFinancialPopup-VAT", "DialogOk_Contexts")>
    Public Property VAT As VAT
        Get
            Return _VAT
        End Get
        Set(Value As VAT)
            SetPropertyValue(Of VAT)("VAT", _VAT, Value)
        End Set
    End Property
    Private _WorkflowSystemSteps As WorkflowSystemSteps
    <RuleRequiredField("RegistryRowsFinancialPopup-WorkflowSystemSteps", "DialogOk_Contexts"), DataSourceCriteria("WorkflowSystem = '@This.RegistryHeader.RegistryType.WorkflowSystem'")>
    Public Property WorkflowSystemSteps As WorkflowSystemSteps
        Get
            Return _WorkflowSystemSteps
        End Get
        Set(Value As WorkflowSystemSteps)
            SetPropertyValue(Of WorkflowSystemSteps)("WorkflowSystemSteps", _WorkflowSystemSteps, Value)
            ' Skipped while the session loads or saves, so stored values are not overwritten. It
            ' is also skipped when the step is cleared, which leaves HRPerson as it was.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And WorkflowSystemSteps IsNot Nothing Then
                ' The step's own HR responsible takes precedence; otherwise the header's is used,
                ' so a step with no responsible copies the header's person. Picking a step again
                ' overwrites any HRPerson chosen by hand.
                If WorkflowSystemSteps.HRResponsible IsNot Nothing Then
                    Me.HRPerson = WorkflowSystemSteps.HRResponsible
                Else
                    Me.HRPerson = Me.RegistryHeader.HRResponsible
                End If
            End If
        End Set
    End Property
    Private _HRPerson As HRPerson
    <RuleRequiredField("RegistryRowsFinancialPopup-HRPerson", "DialogOk_Contexts")>
    Public Property HRPerson As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(Value As HRPerson)
            SetPropertyValue(Of HRPerson)("HRPerson", _HRPerson, Value)
        End Set
    End Property
    Private _Description As String
    <Size(-1)>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(Value As String)
            SetPropertyValue(Of String)("Description", _Description, Value)
        End Set
    End Property
End Class
