' Holds one choice of the next workflow step for an invoice: the invoice it belongs to, the chosen
' step, and the person who receives it. The step lookup shows only steps from the workflow of the
' invoice's type. Reading HRPerson copies the step's responsible person into it when the step has
' one, so a chosen step with a responsible person overrides a manually set person.
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class InvoiceChoiceNextStep
    Inherits BaseObject

    Private _InvoiceHeader As InvoiceHeader
    Private _HRPerson As HRPerson
    Private _WorkflowSystemSteps As WorkflowSystemSteps

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    <Browsable(False)>
    Public Property InvoiceHeader As InvoiceHeader
        Get
            Return _InvoiceHeader
        End Get
        Set(ByVal value As InvoiceHeader)
            SetPropertyValue("InvoiceHeader", _InvoiceHeader, value)
        End Set
    End Property
    ''' <summary>
    ''' The getter writes _HRPerson directly instead of going through SetPropertyValue, so that copy
    ''' raises no change notification. With no step, or a step without a responsible person, it
    ''' returns whatever was last set.
    ''' </summary>
    Public Property HRPerson As HRPerson
        Get
            If Not _WorkflowSystemSteps Is Nothing Then
                If Not _WorkflowSystemSteps.HRResponsible Is Nothing Then
                    _HRPerson = _WorkflowSystemSteps.HRResponsible
                End If
            End If
            Return _HRPerson
        End Get
        Set(value As HRPerson)
            SetPropertyValue("HRPerson", _HRPerson, value)
        End Set
    End Property

    <DataSourceCriteria("WorkflowSystem.Oid='@This.InvoiceHeader.InvoiceType.WorkflowSystem.Oid'"), ImmediatePostData(True)>
    Public Property WorkflowSystemSteps As WorkflowSystemSteps
        Get
            Return _WorkflowSystemSteps
        End Get
        Set(ByVal value As WorkflowSystemSteps)
            SetPropertyValue("WorkflowSystemSteps", _WorkflowSystemSteps, value)
        End Set
    End Property

End Class
