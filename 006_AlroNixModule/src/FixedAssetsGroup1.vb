' Persistent grouping record for fixed assets, scoped to a CustomersFrom and carrying a short
' name, a NumberGenerator and optional ReportData. It owns a collection of FixedAssetsGLParameters
' through a named XPO association whose other end is FixedAssetsGLParameters.FixedAssetsGroup1.
' Two required-field rules make a save fail validation until the short name and the number
' generator are filled in.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class FixedAssetsGroup1
    Inherits BaseObject

    Private _CustomersFrom As CustomersFrom
    Private _ShortName As String
    Private _NumberGenerator As NumberGenerator
    Private _ReportData As ReportData

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    ''' <summary>
    ''' The rule is checked in the Save context only, so an empty name can sit on an unsaved object
    ''' but blocks committing it through XAF validation.
    ''' </summary>
    <RuleRequiredField("FixedAssetsGroup1-ShortName", DefaultContexts.Save)> _
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    ''' <summary>
    ''' Same Save-context rule as ShortName: a Nothing generator fails validation on save.
    ''' </summary>
    <RuleRequiredField("FixedAssetsGroup1-NumberGenerator", DefaultContexts.Save)> _
    Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property

    Public Property ReportData() As ReportData
        Get
            Return _ReportData
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue(Of ReportData)("ReportData", _ReportData, value)
        End Set
    End Property

    ''' <summary>
    ''' Hidden from list and lookup views, so the collection shows only where detail views display
    ''' it.
    ''' </summary>
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    <Association("FixedAssetsGroup1-FixedAssetsGLParameters", GetType(FixedAssetsGLParameters))> _
    Public ReadOnly Property FixedAssetsGLParameters() As XPCollection(Of FixedAssetsGLParameters)
        Get
            Return GetCollection(Of FixedAssetsGLParameters)("FixedAssetsGLParameters")
        End Get
    End Property
End Class
