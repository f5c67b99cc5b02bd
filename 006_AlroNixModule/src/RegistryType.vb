' Defines a persistent XPO configuration object for a registry type. It holds the type's
' classification enums, the workflow system, number generator and CustomersFrom it belongs to, a
' default directory and a CRM type. Its Rule5DMatrix carries the Require flags that
' RegistryRowsFinancialControlling reads through RegistryHeader.RegistryType to make dimensions
' mandatory. Save-time rules require WorkflowSystem, NumberGenerator and CustomersFrom. The
' WorkflowSystem lookup filters on CustomersFrom, so that value is best set first.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation


<NavigationItem("GeneralStock")>
<DefaultClassOptions()>
Public Class RegistryType
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' New types start with RegistryGLAccount and AutomaticSetResponsible off. Loaded objects keep
    ''' their stored values, since AfterConstruction runs only when an object is created.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction
        RegistryGLAccount = False
        AutomaticSetResponsible = False
    End Sub

    Private _RegistryGLAccount As Boolean
    Public Property RegistryGLAccount As Boolean
        Get
            Return _RegistryGLAccount
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("RegistryGLAccount", _RegistryGLAccount, value)
        End Set
    End Property

    Private _RegistryMainType As eRegistryMainType
    Public Property RegistryMainType As eRegistryMainType
        Get
            Return _RegistryMainType
        End Get
        Set(value As eRegistryMainType)
            SetPropertyValue(Of eRegistryMainType)("RegistryMainType", _RegistryMainType, value)
        End Set
    End Property

    Private _RegistryDirection As eRegistryDirection
    Public Property RegistryDirection As eRegistryDirection
        Get
            Return _RegistryDirection
        End Get
        Set(value As eRegistryDirection)
            SetPropertyValue(Of eRegistryDirection)("RegistryDirection", _RegistryDirection, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _WorkflowSystem As WorkflowSystem
    ''' <summary>
    ''' Required on save. The lookup lists only workflow systems whose CustomersFrom equals this
    ''' type's.
    ''' </summary>
    <RuleRequiredField("RegistryType-WorkflowSystem", DefaultContexts.Save)>
    <DataSourceCriteria("CustomersFrom = '@This.CustomersFrom'")>
    Public Property WorkflowSystem As WorkflowSystem
        Get
            Return _WorkflowSystem
        End Get
        Set(value As WorkflowSystem)
            SetPropertyValue(Of WorkflowSystem)("WorkflowSystem", _WorkflowSystem, value)
        End Set
    End Property

    Private _NumberGenerator As NumberGenerator
    ''' <summary>
    ''' Required on save, so every registry type must name a number generator.
    ''' </summary>
    <RuleRequiredField("", DefaultContexts.Save)>
    Public Property NumberGenerator As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' Required on save; it also filters the WorkflowSystem lookup.
    ''' </summary>
    <RuleRequiredField("RegistryType-CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _DefaultDirectory As String
    Public Property DefaultDirectory As String
        Get
            Return _DefaultDirectory
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("DefaultDirectory", _DefaultDirectory, value)
        End Set
    End Property

    Private _RegistryCRMType As eRegistryCRMType
    Public Property RegistryCRMType As eRegistryCRMType
        Get
            Return _RegistryCRMType
        End Get
        Set(value As eRegistryCRMType)
            SetPropertyValue(Of eRegistryCRMType)("RegistryCRMType", _RegistryCRMType, value)
        End Set
    End Property

    Private _Rule5DMatrix As Rule5DMatrix
    ''' <summary>
    ''' No rule requires this matrix. The validation rules of RegistryRowsFinancialControlling read
    ''' RequireControlling, RequireCostHolder, RequireCostPlace, RequireUniqueObjects and
    ''' RequireJobNumberObjects from it through RegistryHeader.RegistryType.
    ''' </summary>
    Public Property Rule5DMatrix As Rule5DMatrix
        Get
            Return _Rule5DMatrix
        End Get
        Set(value As Rule5DMatrix)
            SetPropertyValue(Of Rule5DMatrix)("Rule5DMatrix", _Rule5DMatrix, value)
        End Set
    End Property

    Private _AutomaticSetResponsible As Boolean
    Public Property AutomaticSetResponsible As Boolean
        Get
            Return _AutomaticSetResponsible
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("AutomaticSetResponsible", _AutomaticSetResponsible, value)
        End Set
    End Property

End Class
