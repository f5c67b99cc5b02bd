' Persists one line of a certificate of contract, tying a certificate header to a single
' ContractRows record of that header's contract, with a display name read through the header.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering

<DefaultClassOptions()>
<NavigationItem(False)> _
<CreatableItem(False)> _
<DefaultProperty("DisplayName")>
Public Class CertificateofContractRows
    Inherits BaseObject

    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Private _CertificateofContractHeader As CertificateofContractHeader
    ''' <summary>
    ''' Two-way link to the owning header. DisplayName and the ContractRows lookup filter both read
    ''' through it, and the filter resolves against its Contracts.
    ''' </summary>
    <Association("CertificateofContractHeader-CertificateofContractRows")> _
    Public Property CertificateofContractHeader() As CertificateofContractHeader
        Get
            Return _CertificateofContractHeader
        End Get
        Set(ByVal value As CertificateofContractHeader)
            SetPropertyValue(Of CertificateofContractHeader)("CertificateofContractHeader", _CertificateofContractHeader, value)
        End Set
    End Property
    Private _ContractRows As ContractRows
    ''' <summary>
    ''' The lookup offers only rows of the header's contract whose CertificateofContractRows
    ''' reference is still empty, so a contract row that is already linked to a certificate row is
    ''' not offered again.
    ''' </summary>
    <DataSourceCriteria("Contracts='@This.CertificateofContractHeader.Contracts' and isnull(CertificateofContractRows)=True")>
    Public Property ContractRows() As ContractRows
        Get
            Return _ContractRows
        End Get
        Set(ByVal value As ContractRows)
            SetPropertyValue(Of ContractRows)("ContractRows", _ContractRows, value)
        End Set
    End Property
    Public Readonly Property DisplayName
        Get
            ' Returns an empty string while loading or saving, or while the row has no header yet.
            ' Otherwise the header's Contracts and CustomersFrom must be set, or this throws a
            ' NullReferenceException.
            If (Not Session.IsObjectsLoading) And (Not Session.IsObjectsSaving) And _CertificateofContractHeader IsNot Nothing Then
                ' The result is the customer's FullName, a comma and a space, then the header's
                ' DateExecution as CStr formats it in the current culture.
                Return _CertificateofContractHeader.Contracts.CustomersFrom.FullName + ", " + CStr(_CertificateofContractHeader.DateExecution)
            Else
                Return ""
            End If
        End Get
    End Property

End Class
