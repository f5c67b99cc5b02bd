' Defines a persisted type for incoming delivery notes, holding the customer source, import mode,
' pricing and order flags, a number generator, a report and a registry type. New records get their
' defaults in AfterConstruction, and each setter goes through SetPropertyValue so the session
' tracks the change. IsPrice controls the registry type: the appearance rule hides RegistryType
' when IsPrice is False, and its required-field rule applies only when IsPrice is True. The
' RegistryType lookup is fed by RegistryTypeCollection, which depends on the current CustomersFrom
' and on the workflow steps of each candidate registry type.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Notifications
<NavigationItem("BusinessStocks")>
<Appearance("DeliveryNoteInType - Hide RegistryType if  IsPrice=False", AppearanceItemType.ViewItem, "IsPrice=False", TargetItems:="RegistryType",
            Visibility:=ViewItemVisibility.Hide)>
<DefaultClassOptions> _
Public Class DeliveryNoteInType
    Inherits BaseObject
    ''' <summary>
    ''' Runs only when a new object is created, not when one is loaded, so these are defaults for
    ''' new records; IsOrderOut ends up True even though its field initializer is False.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        Me.ImportMode = eImportMode.eInternalwithVAT
        Me.IsPrice = True
        Me.IsOrderOut = True
    End Sub
    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' Also the filter value in RegistryTypeCollection, so changing it changes which registry types
    ''' can be picked.
    ''' </summary>
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _ImportMode As eImportMode
    Public Property ImportMode() As eImportMode
        Get
            Return _ImportMode
        End Get
        Set(ByVal value As eImportMode)
            SetPropertyValue("ImportMode", _ImportMode, value)
        End Set
    End Property
    Private _IsPrice As Boolean = True
    ''' <summary>
    ''' Posts each change at once, so the view re-evaluates the appearance rule that hides
    ''' RegistryType and the conditional RegistryType rule while the user edits.
    ''' </summary>
    <ImmediatePostData()>
    <RuleRequiredField("DeliveryNoteInType.IsPrice", DefaultContexts.Save)>
    Public Property IsPrice() As Boolean
        Get
            Return _IsPrice
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsPrice", _IsPrice, value)
        End Set
    End Property
    Private _IsOrderOut As Boolean = False
    Public Property IsOrderOut() As Boolean
        Get
            Return _IsOrderOut
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsOrderOut", _IsOrderOut, value)
        End Set
    End Property
    Private _ShortName As String
    <RuleRequiredField("DeliveryNoteInType.ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property
    Private _NumberGenerator As NumberGenerator
    <RuleRequiredField("DeliveryNoteInType.NumberGenerator", DefaultContexts.Save)>
    Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property
    Private _ReportData As ReportData
    Public Property ReportData() As ReportData
        Get
            Return _ReportData
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue("ReportData", _ReportData, value)
        End Set
    End Property


    Private _RegistryType As RegistryType
    ''' <summary>
    ''' Choices come from RegistryTypeCollection, and a value is required on save only when IsPrice
    ''' is True.
    ''' </summary>
    <DataSourceProperty("RegistryTypeCollection")>
    <RuleRequiredField("DeliveryNoteInType-RegistryType", DefaultContexts.Save, TargetCriteria:="IsPrice=True")>
    Public Property RegistryType As RegistryType
        Get
            Return _RegistryType
        End Get
        Set(value As RegistryType)
            SetPropertyValue("RegistryType", _RegistryType, value)
        End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property RegistryTypeCollection() As XPCollection(Of RegistryType)
        Get
            ' Created with loading disabled, so it stays empty unless it is replaced below.
            Dim _returnRegistryTypeCollection As XPCollection(Of RegistryType) = New XPCollection(Of RegistryType)(Session, False)
            ' Candidates are registry types with RegistryMainType 0 and the same CustomersFrom as
            ' this object, passed as a query parameter.
            Dim _RegistryTypeCollection As XPCollection(Of RegistryType) =
                New XPCollection(Of RegistryType)(Session, CriteriaOperator.Parse("RegistryMainType=0 and CustomersFrom=?", CustomersFrom))
            Dim flag As Boolean = False
            If _RegistryTypeCollection.Count > 0 Then
                Dim _criteriaStr = "Oid in("
                ' A candidate qualifies if any step of its workflow has a VAT-check financial
                ' type, and Exit For stops at the first such step so each Oid is added once; with
                ' candidates A and B where only A has an eCheckVAT step, the string becomes Oid
                ' in('A',).
                For Each _RegistryType_row As RegistryType In _RegistryTypeCollection
                    For Each wfss As WorkflowSystemSteps In _RegistryType_row.WorkflowSystem.WorkflowSystemSteps
                        If wfss.StepFinancialType = eStepFinancialType.eCheckVATPlusControlling Or
                            wfss.StepFinancialType = eStepFinancialType.eCheckVAT Then
                            _criteriaStr &= "'" & _RegistryType_row.Oid.ToString & "',"
                            flag = True
                            Exit For
                        End If
                    Next
                Next
                ' Drops the trailing comma, giving Oid in('A') in that example; when nothing
                ' matched this removes the opening parenthesis instead, but flag is then False and
                ' the string is never parsed.
                _criteriaStr = _criteriaStr.Remove(_criteriaStr.Length - 1, 1)
                _criteriaStr &= ")"
                ' With no candidates or no match, the property returns an empty collection rather
                ' than Nothing.
                If flag Then
                    _returnRegistryTypeCollection =
                                   New XPCollection(Of RegistryType)(Session, CriteriaOperator.Parse(_criteriaStr))
                End If

            End If

            ' Rebuilt and re-queried on every read, so the list follows the current CustomersFrom.
            Return _returnRegistryTypeCollection
        End Get
    End Property


End Class
