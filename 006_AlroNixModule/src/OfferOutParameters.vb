' Stores the settings of one offer type as a persistent XPO object that is bound to a Session.
' Each property keeps its value in a private backing field and changes it through
' SetPropertyValue. SetPropertyValue updates the field only when the value differs, then raises a
' change notification so the session marks the object as modified and bound views refresh. The
' object references NumberGenerator, ReportData, AlertPeriod, WorkflowSystem and BusinessDirectory
' records in the same session, and validation rules for ShortName and NumberGenerator are checked
' when the object is saved.
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Controllers
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.ViewVariantsModule
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.Xpo
Imports DevExpress.XtraScheduler
Imports Newtonsoft.Json
Imports DevExpress.Persistent.Base.General
Imports DevExpress.XtraEditors

''' <summary>
''' Settings for one offer type: numbering, report layouts, alerting, workflow and document
''' text. It is listed under BusinessStocks.
''' </summary>
<DefaultClassOptions, NavigationItem("BusinessStocks")> _
Public Class OfferOutParameters
    Inherits BaseObject

    ''' <summary>
    ''' Backing fields hold the persisted values, and they should be written only through the
    ''' property setters. Assigning a field directly skips change tracking, so the session would not
    ''' see the edit as pending.
    ''' </summary>
    Private _CustomersFrom As CustomersFrom
    Private _OfferOutMainType As eOfferOutMainType
    Private _OfferOutMainType2 As eOfferOutMainType2
    Private _ShortName As String
    Private _Description As String
    Private _NumberGenerator As NumberGenerator
    Private _IsGenerateNumber_First As Boolean = False
    Private _ReportData As ReportData
    Private _ReportData1 As ReportData
    Private _ReportData2 As ReportData
    Private _ReportData3 As ReportData
    Private _AlertPeriod As AlertPeriod
    Private _DocumentBody As String
    Private _WorkflowSystem As WorkflowSystem
    Private _MasterBusinessDirectory As BusinessDirectory

    ''' <summary>
    ''' XPO calls this constructor both when it creates a new object and when it loads an existing
    ''' one. The session passed in owns the object and must also own any referenced objects assigned
    ''' to its properties.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' The two enum fields default to the member with value 0 on new records.
    ''' </summary>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            ' The name string must match the property name exactly, because SetPropertyValue
            ' raises its change notification under that name.
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    ''' <summary>
    ''' XPO stores enum values as their underlying integer by default. Reordering or renumbering the
    ''' enum members would therefore change how saved rows are read back.
    ''' </summary>
    Public Property OfferOutMainType() As eOfferOutMainType
        Get
            Return _OfferOutMainType
        End Get
        Set(value As eOfferOutMainType)
            SetPropertyValue("OfferOutMainType", _OfferOutMainType, value)
        End Set
    End Property

    Public Property OfferOutMainType2() As eOfferOutMainType2
        Get
            Return _OfferOutMainType2
        End Get
        Set(value As eOfferOutMainType2)
            SetPropertyValue("OfferOutMainType2", _OfferOutMainType2, value)
        End Set
    End Property


    ''' <summary>
    ''' Required on save.
    ''' </summary>
    <RuleRequiredField("", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            ' An empty string still counts as missing for the required-field rule, so it fails
            ' validation on save just like Nothing.
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    ''' <summary>
    ''' Without this attribute XPO maps a string property to its default column length of 100
    ''' characters.
    ''' </summary>
    <Size(-1)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    ''' <summary>
    ''' Required on save but not cloned, so a copied offer type cannot be saved until a
    ''' generator is chosen.
    ''' </summary>
    <RuleRequiredField("", DefaultContexts.Save)>
    <NonCloneable()> Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(value As NumberGenerator)
            ' Clearing the generator to Nothing is accepted here, and the required-field rule only
            ' rejects it when the object is saved.
            SetPropertyValue("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property


    ''' <summary>
    ''' Defaults to False.
    ''' </summary>
    Public Property IsGenerateNumber_First() As Boolean

        Get
            Return _IsGenerateNumber_First
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsGenerateNumber_First", _IsGenerateNumber_First, value)
        End Set
    End Property

    ''' <summary>
    ''' The four report slots are independent, and none of them is required.
    ''' </summary>
    Public Property ReportData() As ReportData
        Get
            Return _ReportData
        End Get
        Set(value As ReportData)
            ' Any of the four report references may be left as Nothing, so code that reads them
            ' must check for Nothing before using one.
            SetPropertyValue("ReportData", _ReportData, value)
        End Set
    End Property

    Public Property ReportData1() As ReportData
        Get
            Return _ReportData1
        End Get
        Set(value As ReportData)
            SetPropertyValue("ReportData1", _ReportData1, value)
        End Set
    End Property


    Public Property ReportData2() As ReportData
        Get
            Return _ReportData2
        End Get
        Set(value As ReportData)
            SetPropertyValue("ReportData2", _ReportData2, value)
        End Set
    End Property

    Public Property ReportData3() As ReportData
        Get
            Return _ReportData3
        End Get
        Set(value As ReportData)
            SetPropertyValue("ReportData3", _ReportData3, value)
        End Set
    End Property

    Public Property AlertPeriod() As AlertPeriod
        Get
            Return _AlertPeriod
        End Get
        Set(value As AlertPeriod)
            ' This is a reference to an AlertPeriod record, not a stored duration, so edits to
            ' that record are seen by every offer type that points to it.
            SetPropertyValue("AlertPeriod", _AlertPeriod, value)
        End Set
    End Property

    ''' <summary>
    ''' Size(-1) makes the column unlimited text, the same as for Description.
    ''' </summary>
    <Size(-1)>
    Public Property DocumentBody() As String
        Get
            Return _DocumentBody
        End Get
        Set(value As String)
            SetPropertyValue("DocumentBody", _DocumentBody, value)
        End Set
    End Property

    Public Property WorkflowSystem() As WorkflowSystem
        Get
            Return _WorkflowSystem
        End Get
        Set(value As WorkflowSystem)
            ' Reassigning the workflow here changes only this reference and leaves the
            ' WorkflowSystem object itself unchanged.
            SetPropertyValue("WorkflowSystem", _WorkflowSystem, value)
        End Set
    End Property

    Public Property MasterBusinessDirectory() As BusinessDirectory
        Get
            Return _MasterBusinessDirectory
        End Get
        Set(value As BusinessDirectory)
            ' This setter is not validated, so the reference can be saved as Nothing.
            SetPropertyValue("MasterBusinessDirectory", _MasterBusinessDirectory, value)
        End Set
    End Property

End Class
