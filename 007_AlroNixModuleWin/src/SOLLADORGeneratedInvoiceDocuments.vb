' Links one attached file to a generated invoice. The Association attribute ties the invoice
' reference to that invoice's collection of these rows, and File is Aggregated, so the FileData
' belongs to this row and is deleted with it. DeferredDeletion(False) removes the row outright
' instead of marking it.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base

''' <summary>
''' A document attached to a generated invoice.
''' </summary>
<NavigationItem(False), DeferredDeletion(False)> _
Public Class SOLLADORGeneratedInvoiceDocuments
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' Setting this reference also updates the invoice's side of the association, and XPO pairs the
    ''' two sides by the association name given here.
    ''' </summary>
    Private _SOLLADORGeneratedInvoice As SOLLADORGeneratedInvoice
    <Association("SOLLADORGeneratedInvoice-SOLLADORGeneratedInvoiceDocuments", GetType(SOLLADORGeneratedInvoice))> _
    Public Property SOLLADORGeneratedInvoice() As SOLLADORGeneratedInvoice
        Get
            Return _SOLLADORGeneratedInvoice
        End Get
        Set(ByVal value As SOLLADORGeneratedInvoice)
            SetPropertyValue(Of SOLLADORGeneratedInvoice)("SOLLADORGeneratedInvoice", _SOLLADORGeneratedInvoice, value)
        End Set
    End Property
    Private _File As FileData
    <DevExpress.Xpo.Aggregated()> _
    Public Property File() As FileData
        Get
            Return _File
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)("File", _File, value)
        End Set
    End Property
End Class
