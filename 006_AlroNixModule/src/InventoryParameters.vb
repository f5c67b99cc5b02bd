' Holds inventory settings as a persistent object: the customers source, the storage, the number
' generator, an Excel-related text and an attached file. It cannot be created from the UI and has
' no navigation entry, so records are made by code or reached through links from other views.
' Three references must be filled before saving, and validation rules in the Save context enforce
' this. Every setter goes through SetPropertyValue, which stores the value and raises the change
' notification that XPO and the views rely on.
Imports System.ComponentModel

Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation


<DefaultClassOptions()>
<CreatableItem(False)>
<NavigationItem(False)>
<DefaultProperty("NumberGenerator")>
Public Class InventoryParameters
    Inherits BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _CustomersFrom As CustomersFrom
    <RuleRequiredFieldAttribute("InventoryParameters - CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _Storage As Storage
    <RuleRequiredFieldAttribute("InventoryParameters - Storage", DefaultContexts.Save)>
    Public Property Storage() As Storage
        Get
            Return _Storage
        End Get
        Set(value As Storage)
            SetPropertyValue(Of Storage)("Storage", _Storage, value)
        End Set
    End Property

    Private _NumberGenerator As NumberGenerator
    <RuleRequiredFieldAttribute("InventoryParameters - NumberGenerator", DefaultContexts.Save)>
    Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property

    Private _ExcelProperty As String
    ''' <summary>
    ''' Size(-1) removes the default string length limit, so this column holds text of any length.
    ''' </summary>
    <Size(-1)>
    Public Property ExcelProperty() As String
        Get
            Return _ExcelProperty
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ExcelProperty", _ExcelProperty, value)
        End Set
    End Property

    Private _ExcelFile As FileData
    ''' <summary>
    ''' The file is hidden in both list and detail views, so only code sets it and the user never
    ''' edits it directly.
    ''' </summary>
    <VisibleInListView(False)>
    <VisibleInDetailView(False)>
    Public Property ExcelFile() As FileData
        Get
            Return _ExcelFile
        End Get
        Set(value As FileData)
            SetPropertyValue(Of FileData)("ExcelFile", _ExcelFile, value)
        End Set
    End Property

End Class
