' Persistent XPO header for an invoice factoring agreement. It holds a document number, a contract
' file, a description, an execution date, an interest percent, and a spreadsheet kept both as XML
' text and as a file. It also owns a one-to-many association to InvoiceFactoringRows.
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class InvoiceFactoringHeader
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    Private _DocumentNumber As String
    ''' <summary>
    ''' ContractFile and SpreadFile are separate FileData references, each stored as its own record.
    ''' </summary>
    Private _ContractFile As DevExpress.Persistent.BaseImpl.FileData
    Private _Description As String
    Private _DateExecution As Date
    Private _InterestPercent As Double
    Private _SpreadXML As String
    Private _SpreadFile As FileData

    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property
    Public Property ContractFile() As FileData
        Get
            Return _ContractFile
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue("ContractFile", _ContractFile, value)
        End Set
    End Property
    ''' <summary>
    ''' Size -1 is the same unlimited-length setting as SizeAttribute.Unlimited on SpreadXML, so
    ''' long descriptions are stored in full.
    ''' </summary>
    <Size(-1)> _
    Public Property Description() As String

        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property
    ''' <summary>
    ''' Stored as a plain Double; this class applies no range check.
    ''' </summary>
    Public Property InterestPercent() As Double
        Get
            Return _InterestPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("InterestPercent", _InterestPercent, value)
        End Set
    End Property
    <Size(SizeAttribute.Unlimited)> _
    Public Property SpreadXML() As String
        Get
            Return _SpreadXML
        End Get
        Set(ByVal value As String)
            SetPropertyValue("SpreadXML", _SpreadXML, value)
        End Set
    End Property
    Public Property SpreadFile() As FileData
        Get
            Return _SpreadFile
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue("SpreadFile", _SpreadFile, value)
        End Set
    End Property

    ''' <summary>
    ''' The association name must match the one on the InvoiceFactoringRows side. GetCollection
    ''' returns the session-managed collection, so adding a row here sets that row's reference back
    ''' to this header.
    ''' </summary>
    <Association("InvoiceFactoringHeader-InvoiceFactoringRows", GetType(InvoiceFactoringRows)), VisibleInLookupListView(False), VisibleInListView(False)> _
    Public ReadOnly Property InvoiceFactoringRows() As XPCollection(Of InvoiceFactoringRows)
        Get
            Return GetCollection(Of InvoiceFactoringRows)("InvoiceFactoringRows")
        End Get
    End Property

End Class
