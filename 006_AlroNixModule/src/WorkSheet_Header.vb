' Persistent header of a work sheet. It owns five aggregated child collections, references
' customer, place, cost, currency and type records, and keeps the sheet's dates, texts, states and
' files in its own columns. AfterConstruction stamps a new sheet with the current user, read again
' into the sheet's own session. A group of row_ fields holds single row values on the header
' itself, apart from the WorkSheet_Rows collection. StorageOutRows is not an association; it
' queries storage out rows through their header's link back to this sheet each time it is read.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A work sheet: work done for a customer at a work place, its rows, documents and cost rows.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("Support")>
Public Class WorkSheet_Header
    Inherits BaseObject

    ''' <summary>
    ''' XPO runs this constructor both when it creates a sheet and when it loads a stored one, so
    ''' defaults for new sheets belong in AfterConstruction, not here.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' XPO calls this only for a newly created sheet, not for one loaded from the database, so a
    ''' later load never replaces the stored creator with whoever opens the sheet.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' TryCast gives Nothing when no one is logged on or the current user is not of type User,
        ' and UserCreated then stays empty.
        UserCreated = TryCast(SecuritySystem.CurrentUser, User)
        ' The current user object belongs to the security system's session, and a sheet may
        ' reference only objects of its own Session, so the same record is fetched again by Oid
        ' and replaces the first value.
        If UserCreated IsNot Nothing Then UserCreated = Session.GetObjectByKey(Of User)(UserCreated.Oid)
    End Sub

    ''' <summary>
    ''' Aggregated makes each child part of the sheet: it is edited inside the sheet's detail view
    ''' and deleted together with the sheet. The association name must match the one on the child's
    ''' reference back to the header, and GetCollection finds the collection by this property's
    ''' name.
    ''' </summary>
    <Association("WorkSheet_Header-WorkSheet_Header_HRPerson"), Aggregated>
    Public ReadOnly Property WorkSheet_Header_HRPerson() As XPCollection(Of WorkSheet_Header_HRPerson)
        Get
            Return GetCollection(Of WorkSheet_Header_HRPerson)("WorkSheet_Header_HRPerson")
        End Get
    End Property

    ''' <summary>
    ''' Reopen reasons are aggregated too, so deleting the sheet deletes them.
    ''' </summary>
    <Association("WorkSheet_Header-WorkSheet_ReopenReason"), Aggregated>
    Public ReadOnly Property WorkSheet_ReopenReason() As XPCollection(Of WorkSheet_ReopenReason)
        Get
            Return GetCollection(Of WorkSheet_ReopenReason)("WorkSheet_ReopenReason")
        End Get
    End Property

    ''' <summary>
    ''' Row objects live here; the row_ fields further down are header columns and do not add
    ''' anything to this collection.
    ''' </summary>
    <Association("WorkSheet_Header-WorkSheet_Rows"), Aggregated>
    Public ReadOnly Property WorkSheet_Rows() As XPCollection(Of WorkSheet_Rows)
        Get
            Return GetCollection(Of WorkSheet_Rows)("WorkSheet_Rows")
        End Get
    End Property

    ''' <summary>
    ''' This association name puts the child type first, unlike the others; the two sides link only
    ''' on an exact match, so the name must be changed on both sides together.
    ''' </summary>
    <Association("Worksheet_Documets-WorkSheet_Header"), Aggregated>
    Public ReadOnly Property Worksheet_Documets() As XPCollection(Of Worksheet_Documets)
        Get
            Return GetCollection(Of Worksheet_Documets)("Worksheet_Documets")
        End Get
    End Property

    ''' <summary>
    ''' Cost rows are aggregated as well and go when the sheet is deleted.
    ''' </summary>
    <Association("WorkSheet_Header-Worksheet_CostRows"), Aggregated>
    Public ReadOnly Property Worksheet_CostRows() As XPCollection(Of Worksheet_CostRows)
        Get
            Return GetCollection(Of Worksheet_CostRows)("Worksheet_CostRows")
        End Get
    End Property


    ''' <summary>
    ''' CostHolder, CostPlace and CurrencyName are one-way references with no Association attribute,
    ''' so the referenced records get no list of sheets.
    ''' </summary>
    Public Property CostHolder() As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue(Of CostHolder)("CostHolder", _CostHolder, value)
        End Set
    End Property
    Private _CostHolder As CostHolder


    Public Property CostPlace() As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(ByVal value As CostPlace)
            SetPropertyValue(Of CostPlace)("CostPlace", _CostPlace, value)
        End Set
    End Property
    Private _CostPlace As CostPlace


    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
        End Set
    End Property
    Private _CurrencyName As CurrencyName


    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property
    Private _Customers As Customers


    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _CustomersFrom As CustomersFrom


    ''' <summary>
    ''' DateClosed, DateCreated and DateExecution are not set anywhere in this class, so a new sheet
    ''' holds DateTime.MinValue in each until they are filled; AfterConstruction does not stamp
    ''' DateCreated.
    ''' </summary>
    Public Property DateClosed() As DateTime
        Get
            Return _DateClosed
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateClosed", _DateClosed, value)
        End Set
    End Property
    Private _DateClosed As DateTime


    Public Property DateCreated() As DateTime
        Get
            Return _DateCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateCreated", _DateCreated, value)
        End Set
    End Property
    Private _DateCreated As DateTime


    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateExecution", _DateExecution, value)
        End Set
    End Property
    Private _DateExecution As DateTime


    ''' <summary>
    ''' Unlimited size stores the text in an unbounded memo column instead of the default
    ''' 100-character column; the same holds for each description field marked this way.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property
    Private _Description As String


    ''' <summary>
    ''' There is no uniqueness rule here, so two sheets may carry the same number.
    ''' </summary>
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property
    Private _DocumentNumber As String


    ''' <summary>
    ''' The flag, SubcontractorCustomers and SubcontractorInvoice are independent fields; nothing
    ''' here clears or requires the other two when the flag changes.
    ''' </summary>
    Public Property IsSubcontractor() As Boolean
        Get
            Return _IsSubcontractor
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsSubcontractor", _IsSubcontractor, value)
        End Set
    End Property
    Private _IsSubcontractor As Boolean


    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property
    Private _JobNumberObjects As JobNumberObjects


    Public Property Question() As Question
        Get
            Return _Question
        End Get
        Set(ByVal value As Question)
            SetPropertyValue(Of Question)("Question", _Question, value)
        End Set
    End Property
    Private _Question As Question


    Public Property Recipe() As Recipe
        Get
            Return _Recipe
        End Get
        Set(ByVal value As Recipe)
            SetPropertyValue(Of Recipe)("Recipe", _Recipe, value)
        End Set
    End Property
    Private _Recipe As Recipe


    ' The subcontractor's own customer record (the company that works on the sheet).
    Public Property SubcontractorCustomers() As Customers
        Get
            ' This uses the same Customers type as the sheet's own customer but a separate column,
            ' so a sheet can name two different customer records.
            Return _SubcontractorCustomers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("SubcontractorCustomers", _SubcontractorCustomers, value)
        End Set
    End Property
    Private _SubcontractorCustomers As Customers


    ''' <summary>
    ''' Each FileData field is its own reference and may be null.
    ''' </summary>
    Public Property SubcontractorInvoice() As FileData
        Get
            Return _SubcontractorInvoice
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)("SubcontractorInvoice", _SubcontractorInvoice, value)
        End Set
    End Property
    Private _SubcontractorInvoice As FileData


    ''' <summary>
    ''' UniqueObjects and JobNumberObjects are plain references with no association back to the
    ''' sheet.
    ''' </summary>
    Public Property UniqueObjects() As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue(Of UniqueObjects)("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property
    Private _UniqueObjects As UniqueObjects


    <Size(SizeAttribute.Unlimited)>
    Public Property WorkDescription() As String
        Get
            Return _WorkDescription
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("WorkDescription", _WorkDescription, value)
        End Set
    End Property
    Private _WorkDescription As String


    <Size(SizeAttribute.Unlimited)>
    Public Property WorkDescriptionOther() As String
        Get
            Return _WorkDescriptionOther
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("WorkDescriptionOther", _WorkDescriptionOther, value)
        End Set
    End Property
    Private _WorkDescriptionOther As String


    ''' <summary>
    ''' WorkHour and WorkTravelKm are doubles that start at 0 and have no range check, so negative
    ''' values are accepted.
    ''' </summary>
    Public Property WorkHour() As Double
        Get
            Return _WorkHour
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("WorkHour", _WorkHour, value)
        End Set
    End Property
    Private _WorkHour As Double


    ''' <summary>
    ''' A WorkPlace carries its own Customers and CustomersFrom, and nothing here checks that they
    ''' match the sheet's fields of the same names.
    ''' </summary>
    Public Property WorkPlace() As WorkPlace
        Get
            Return _WorkPlace
        End Get
        Set(ByVal value As WorkPlace)
            SetPropertyValue(Of WorkPlace)("WorkPlace", _WorkPlace, value)
        End Set
    End Property
    Private _WorkPlace As WorkPlace


    ''' <summary>
    ''' WorkSheetFile and WorkSheetFile_Original are set separately; changing one never touches the
    ''' other.
    ''' </summary>
    Public Property WorkSheetFile() As FileData
        Get
            Return _WorkSheetFile
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)("WorkSheetFile", _WorkSheetFile, value)
        End Set
    End Property
    Private _WorkSheetFile As FileData


    Public Property WorkSheetFile_Original() As FileData
        Get
            Return _WorkSheetFile_Original
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)("WorkSheetFile_Original", _WorkSheetFile_Original, value)
        End Set
    End Property
    Private _WorkSheetFile_Original As FileData


    ''' <summary>
    ''' WorkSheetState and InvoiceState start at the zero member of their enums on a new sheet,
    ''' because AfterConstruction leaves them unset.
    ''' </summary>
    Public Property WorkSheetState() As eWorkSheetState
        Get
            Return _WorkSheetState
        End Get
        Set(ByVal value As eWorkSheetState)
            SetPropertyValue(Of eWorkSheetState)("WorkSheetState", _WorkSheetState, value)
        End Set
    End Property
    Private _WorkSheetState As eWorkSheetState


    ''' <summary>
    ''' The sheet type leads to a print template through WorkSheetType.ReportData; the type itself
    ''' may be null.
    ''' </summary>
    Public Property WorkSheetType() As WorkSheetType
        Get
            Return _WorkSheetType
        End Get
        Set(ByVal value As WorkSheetType)
            SetPropertyValue(Of WorkSheetType)("WorkSheetType", _WorkSheetType, value)
        End Set
    End Property
    Private _WorkSheetType As WorkSheetType


    Public Property WorkTravelKm() As Double
        Get
            Return _WorkTravelKm
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("WorkTravelKm", _WorkTravelKm, value)
        End Set
    End Property
    Private _WorkTravelKm As Double


    <Size(SizeAttribute.Unlimited)>
    Public Property WorkUsedMaterialDescription() As String
        Get
            Return _WorkUsedMaterialDescription
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("WorkUsedMaterialDescription", _WorkUsedMaterialDescription, value)
        End Set
    End Property
    Private _WorkUsedMaterialDescription As String


    ''' <summary>
    ''' The row_ fields are single values stored as header columns, apart from the WorkSheet_Rows
    ''' child objects; nothing in this class copies them into a row.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property row_Description() As String
        Get
            Return _row_Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("row_Description", _row_Description, value)
        End Set
    End Property
    Private _row_Description As String


    ''' <summary>
    ''' row_Quantity starts at 0 and is not checked for sign.
    ''' </summary>
    Public Property row_Quantity() As Double
        Get
            Return _row_Quantity
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("row_Quantity", _row_Quantity, value)
        End Set
    End Property
    Private _row_Quantity As Double


    Public Property row_RowGroup1() As String
        Get
            Return _row_RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("row_RowGroup1", _row_RowGroup1, value)
        End Set
    End Property
    Private _row_RowGroup1 As String


    Public Property row_RowGroup2() As String
        Get
            Return _row_RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("row_RowGroup2", _row_RowGroup2, value)
        End Set
    End Property
    Private _row_RowGroup2 As String


    ''' <summary>
    ''' row_Services and row_Units are one-way references with no association back to the sheet.
    ''' </summary>
    Public Property row_Services() As Services
        Get
            Return _row_Services
        End Get
        Set(ByVal value As Services)
            SetPropertyValue(Of Services)("row_Services", _row_Services, value)
        End Set
    End Property
    Private _row_Services As Services


    Public Property row_ShortName() As String
        Get
            Return _row_ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("row_ShortName", _row_ShortName, value)
        End Set
    End Property
    Private _row_ShortName As String


    Public Property row_Units() As Units
        Get
            Return _row_Units
        End Get
        Set(ByVal value As Units)
            SetPropertyValue(Of Units)("row_Units", _row_Units, value)
        End Set
    End Property
    Private _row_Units As Units


    ''' <summary>
    ''' Like the other enum fields, a new sheet holds the zero member here until it is set.
    ''' </summary>
    Public Property row_WorkRowType() As eWorkRowType
        Get
            Return _row_WorkRowType
        End Get
        Set(ByVal value As eWorkRowType)
            SetPropertyValue(Of eWorkRowType)("row_WorkRowType", _row_WorkRowType, value)
        End Set
    End Property
    Private _row_WorkRowType As eWorkRowType


    Public Property row_WorkType() As eWorkType
        Get
            Return _row_WorkType
        End Get
        Set(ByVal value As eWorkType)
            SetPropertyValue(Of eWorkType)("row_WorkType", _row_WorkType, value)
        End Set
    End Property
    Private _row_WorkType As eWorkType

    Public Property InvoiceState() As eInvoiceState
        Get
            Return _InvoiceState
        End Get
        Set(ByVal value As eInvoiceState)
            SetPropertyValue(Of eInvoiceState)("InvoiceState", _InvoiceState, value)
        End Set
    End Property
    Private _InvoiceState As eInvoiceState

    ''' <summary>The user who created the sheet; the subcontractor lists filter on it.</summary>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property
    Private _UserCreated As User

    ''' <summary>The storage out rows of the storage outs made for this work sheet.</summary>
    Public ReadOnly Property StorageOutRows() As XPCollection(Of StorageOutRows)
        Get
            ' Each read builds a new collection and query, so nothing is cached and the result
            ' reflects the stored rows at that moment. Because this is not an association, adding
            ' rows to the collection does not link them to this sheet. The criterion follows each
            ' row to its StorageOutHeader and on to that header's WorkSheet_Header, then compares
            ' Oids.
            Return New XPCollection(Of StorageOutRows)(Session, CriteriaOperator.Parse("StorageOutHeader.WorkSheet_Header.Oid=?", Oid))
        End Get
    End Property
End Class
