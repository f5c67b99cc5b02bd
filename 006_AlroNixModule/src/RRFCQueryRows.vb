' Defines one persistent row of an RRFC query that links its parent header to an invoice row, a
' registry header and a financial controlling registry row. Only the header link is an
' association. The other three are plain references with no inverse collection.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions()>
<DeferredDeletion(False)>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class RRFCQueryRows
    Inherits BaseObject

    Private _RRFCQueryHeader As RRFCQueryHeader
    Private _InvoiceRows As InvoiceRows
    Private _RegistryHeader As RegistryHeader
    Private _RegistryRowsFinancialControlling As RegistryRowsFinancialControlling

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

#Region "Properties"

    ''' <summary>
    ''' This is the many side of the header's RRFCQueryRows association. Setting it also places the
    ''' row in that header's collection.
    ''' </summary>
    <Association("RRFCQueryHeader-RRFCQueryRows", GetType(RRFCQueryHeader))>
    Public Property RRFCQueryHeader As RRFCQueryHeader
        Set(value As RRFCQueryHeader)
            SetPropertyValue("RRFCQueryHeader", _RRFCQueryHeader, value)
        End Set
        Get
            Return _RRFCQueryHeader
        End Get
    End Property

    ''' <summary>
    ''' InvoiceRows, RegistryHeader and RegistryRowsFinancialControlling are plain references, so
    ''' the target objects keep no list of the rows that point to them.
    ''' </summary>
    Public Property InvoiceRows As InvoiceRows
        Set(value As InvoiceRows)
            SetPropertyValue("InvoiceRows", _InvoiceRows, value)
        End Set
        Get
            Return _InvoiceRows
        End Get
    End Property

    Public Property RegistryHeader As RegistryHeader
        Set(ByVal value As RegistryHeader)
            SetPropertyValue("RegistryHeader", _RegistryHeader, value)
        End Set
        Get
            Return _RegistryHeader
        End Get
    End Property

    Public Property RegistryRowsFinancialControlling As RegistryRowsFinancialControlling
        Set(value As RegistryRowsFinancialControlling)
            SetPropertyValue("RegistryRowsFinancialControlling", _RegistryRowsFinancialControlling, value)
        End Set
        Get
            Return _RegistryRowsFinancialControlling
        End Get
    End Property
#End Region
End Class
