' Defines a kind of outgoing delivery note as a persistent configuration object listed under
' BusinessStocks. DeliveryNoteOutHeader.OnSaving uses its NumberGenerator to number new notes, so
' each type carries its own numbering. It also holds an export mode, a report, a currency and an
' IsPrice flag.
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports System.ComponentModel
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Demos
Imports DevExpress.Persistent.Base

<DefaultClassOptions(), NavigationItem("BusinessStocks")> _
Public Class DeliveryNoteOutType
    Inherits BaseObject
    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
 
    Private _ExportMode As eExportMode
    Public Property ExportMode As eExportMode
        Get
            Return _ExportMode
        End Get
        Set(value As eExportMode)
            SetPropertyValue(Of eExportMode)("ExportMode", _ExportMode, value)
        End Set
    End Property

    ''' <summary>
    ''' New types start with IsPrice True.
    ''' </summary>
    Private _IsPrice As Boolean = True
    <RuleRequiredFieldAttribute("DeliveryNoteOutType.IsPrice", DefaultContexts.Save)>
    Public Property IsPrice As Boolean
        Get
            Return _IsPrice
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("IsPrice", _IsPrice, value)
        End Set
    End Property

    Private _ShortName As String
    <RuleRequiredFieldAttribute("DeliveryNoteOutType.ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    Private _NumberGenerator As NumberGenerator
    ''' <summary>
    ''' Required on save because DeliveryNoteOutHeader calls this generator whenever a note of this
    ''' type is saved without a document number, and that call needs it to be set.
    ''' </summary>
    <RuleRequiredFieldAttribute("DeliveryNoteOutType.NumberGenerator", DefaultContexts.Save)> _
    Public Property NumberGenerator As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property

    Private _ReportData As ReportData
    ''' <summary>
    ''' ReportData and CurrencyName must also be set before a type can be saved.
    ''' </summary>
    <RuleRequiredFieldAttribute("DeliveryNoteOutType.ReportData", DefaultContexts.Save)>
    Public Property ReportData As ReportData
        Get
            Return _ReportData
        End Get
        Set(value As ReportData)
            SetPropertyValue(Of ReportData)("ReportData", _ReportData, value)
        End Set
    End Property

    Private _CurrencyName As CurrencyName
    <RuleRequiredFieldAttribute("DeliveryNoteOutType.CurrencyName", DefaultContexts.Save)>
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
        End Set
    End Property

End Class
