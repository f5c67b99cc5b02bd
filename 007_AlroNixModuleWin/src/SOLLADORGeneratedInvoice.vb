' Declares the XPO business classes behind a SOLLADOR import. Generated-invoice records and
' import-row records both hang off a SOLLADORImportHeader, through two separately named
' associations. Two non-persistent popup objects carry the chosen export directory and invoice
' options. A generated invoice references one InvoiceHeader and a PDF FileData and owns an
' aggregated collection of document records, so deleting it deletes them too. Persistent setters
' go through SetPropertyValue, which stores the value and raises change notification for the
' session.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.XtraEditors
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports AlroNix.Module

''' <summary>
''' DeferredDeletion(False) makes XPO delete rows physically rather than marking them as deleted;
''' the object is hidden from navigation and cannot be created from the UI.
''' </summary>
<DefaultClassOptions> _
<NavigationItem(False), CreatableItem(False)> _
<AllowSort(False)> _
<DeferredDeletion(False)> _
Public Class SOLLADORGeneratedInvoice
    Inherits BaseObject

    ''' <summary>
    ''' Backing fields that are only written through SetPropertyValue, so that changes are tracked.
    ''' </summary>
    Private _SOLLADORImportHeader As SOLLADORImportHeader
    Private _InvoiceHeader As InvoiceHeader
    Private _PdfOriginalWithAttachments As FileData

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' Place your initialization code here.
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here.
    End Sub

    ''' <summary>
    ''' The association name must match the collection declared on SOLLADORImportHeader, or XPO
    ''' cannot pair the two ends.
    ''' </summary>
    <Association("SOLLADORImportHeader-SOLLADORGeneratedInvoice", GetType(SOLLADORImportHeader))>
    Public Property SOLLADORImportHeader As SOLLADORImportHeader
        Get
            Return _SOLLADORImportHeader
        End Get
        Set(ByVal value As SOLLADORImportHeader)
            SetPropertyValue(Of SOLLADORImportHeader)(NameOf(SOLLADORImportHeader), _SOLLADORImportHeader, value)
        End Set
    End Property

    ''' <summary>
    ''' A plain reference with no association, so InvoiceHeader gets no back collection of these
    ''' records.
    ''' </summary>
    Public Property InvoiceHeader As InvoiceHeader
        Get
            Return _InvoiceHeader
        End Get
        Set(ByVal value As InvoiceHeader)
            SetPropertyValue(Of InvoiceHeader)(NameOf(InvoiceHeader), _InvoiceHeader, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as a reference to a separate FileData record holding the file content.
    ''' </summary>
    Public Property PdfOriginalWithAttachments As FileData
        Get
            Return _PdfOriginalWithAttachments
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)(NameOf(PdfOriginalWithAttachments), _PdfOriginalWithAttachments, value)
        End Set
    End Property

    ''' <summary>
    ''' Aggregated ownership means the document records are saved and deleted with this invoice, and
    ''' the list view does not show the collection.
    ''' </summary>
    <DevExpress.Persistent.Base.VisibleInListView(False)>
    <DevExpress.Xpo.Aggregated, Association("SOLLADORGeneratedInvoice-SOLLADORGeneratedInvoiceDocuments", GetType(SOLLADORGeneratedInvoiceDocuments))>
    Public ReadOnly Property DocumentFile As XPCollection(Of SOLLADORGeneratedInvoiceDocuments)
        Get
            ' GetCollection keys the collection by property name, so the NameOf must stay equal to
            ' the property name used in the association.
            Return GetCollection(Of SOLLADORGeneratedInvoiceDocuments)(NameOf(DocumentFile))
        End Get
    End Property
End Class


''' <summary>
''' One imported sheet row stored as eight generic text columns; the appearance rule paints every
''' cell of a row light gray in list views when Col08 equals 'H'.
''' </summary>
<DefaultClassOptions> _
<NavigationItem(False), CreatableItem(False)> _
<AllowSort(False)> _
<DeferredDeletion(False)> _
<Appearance("Set line to red if Col08=H", AppearanceItemType:="ViewItem", TargetItems:="*", Context:="ListView", BackColor:="LightGray", Criteria:="Col08='H'")>
Public Class SOLLADORImportRows
    Inherits BaseObject

    ''' <summary>
    ''' This uses a different association name from SOLLADORGeneratedInvoice, so rows and
    ''' generated invoices appear as separate collections on the header.
    ''' </summary>
    Private _SOLLADORImportHeader As SOLLADORImportHeader
    ''' <summary>
    ''' Ordinal stored with the row; nothing in this class assigns it.
    ''' </summary>
    Private _RowIndex As Long
    ''' <summary>
    ''' Each column is limited to 255 characters by its Size attribute.
    ''' </summary>
    Private _Col01 As String
    Private _Col02 As String
    Private _Col03 As String
    Private _Col04 As String
    Private _Col05 As String
    Private _Col06 As String
    Private _Col07 As String
    Private _Col08 As String

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' Place your initialization code here.
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here.
    End Sub

    ''' <summary>
    ''' Links the row to its header's rows collection, which is kept apart from the
    ''' generated-invoice collection.
    ''' </summary>
    <Association("SOLLADORImportHeader-SOLLADORImportRows", GetType(SOLLADORImportHeader))>
    Public Property SOLLADORImportHeader As SOLLADORImportHeader
        Get
            Return _SOLLADORImportHeader
        End Get
        Set(ByVal value As SOLLADORImportHeader)
            SetPropertyValue(Of SOLLADORImportHeader)(NameOf(SOLLADORImportHeader), _SOLLADORImportHeader, value)
        End Set
    End Property

    Public Property RowIndex As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)(NameOf(RowIndex), _RowIndex, value)
        End Set
    End Property

    <Size(255)>
    Public Property Col01 As String
        Get
            Return _Col01
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(Col01), _Col01, value)
        End Set
    End Property

    <Size(255)>
    Public Property Col02 As String
        Get
            Return _Col02
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(Col02), _Col02, value)
        End Set
    End Property

    <Size(255)>
    Public Property Col03 As String
        Get
            Return _Col03
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(Col03), _Col03, value)
        End Set
    End Property

    <Size(255)>
    Public Property Col04 As String
        Get
            Return _Col04
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(Col04), _Col04, value)
        End Set
    End Property

    <Size(255)>
    Public Property Col05 As String
        Get
            Return _Col05
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(Col05), _Col05, value)
        End Set
    End Property

    <Size(255)>
    Public Property Col06 As String
        Get
            Return _Col06
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(Col06), _Col06, value)
        End Set
    End Property

    <Size(255)>
    Public Property Col07 As String
        Get
            Return _Col07
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(Col07), _Col07, value)
        End Set
    End Property

    ''' <summary>
    ''' The value 'H' here triggers the gray row appearance declared on the class.
    ''' </summary>
    <Size(255)>
    Public Property Col08 As String
        Get
            Return _Col08
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(Col08), _Col08, value)
        End Set
    End Property

End Class

''' <summary>
''' A non-persistent popup object that is never written to the database; it only carries the output
''' directory chosen in a dialog.
''' </summary>
<DefaultClassOptions> _
<NonPersistent()> _
<NavigationItem(False), CreatableItem(False)> _
Public Class SOLLADORExportPathPopup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' Place your initialization code here.
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here.
    End Sub

    ''' <summary>
    ''' An auto-implemented property, so setting it raises no change notification; Size allows paths
    ''' up to 4000 characters.
    ''' </summary>
    <Size(4000)>
    Public Property OutputDirectory As String
End Class

''' <summary>
''' Non-persistent options for invoice generation. BankInformation is hidden whenever
''' IsRequiredBankInformation is False, while CustomersFrom and the flag itself are always hidden,
''' because the criteria 1=1 always holds. For example, the bank field appears only when the flag is
''' set to True before the view is shown.
''' </summary>
<DefaultClassOptions> _
<NavigationItem(False), CreatableItem(False)> _
<Appearance("Hide SOLLADORInvoicePopup-BankInformation", AppearanceItemType.ViewItem, "IsRequiredBankInformation=False", TargetItems:="BankInformation", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide SOLLADORInvoicePopup-CustomersFrom", AppearanceItemType.ViewItem, "1=1", TargetItems:="CustomersFrom", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide SOLLADORInvoicePopup-IsRequiredBankInformation", AppearanceItemType.ViewItem, "1=1", TargetItems:="IsRequiredBankInformation", Visibility:=ViewItemVisibility.Hide)> _
<NonPersistent()> _
Public Class SOLLADORInvoicePopup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' Place your initialization code here.
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here.
    End Sub

    ''' <summary>
    ''' Always hidden by the appearance rule, so the user cannot edit it in this popup's views.
    ''' </summary>
    Public Property CustomersFrom As CustomersFrom
    Public Property BankInformation As BankInformation
    ''' <summary>
    ''' Controls only whether BankInformation is visible; the flag itself is never shown.
    ''' </summary>
    Public Property IsRequiredBankInformation As Boolean
    ''' <summary>
    ''' Size(-1) makes the text unlimited in length.
    ''' </summary>
    <Size(-1)>
    Public Property Description As String
End Class
