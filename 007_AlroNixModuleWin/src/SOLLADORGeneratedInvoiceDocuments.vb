Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A document (File) attached to a generated SOLLADOR invoice.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class SOLLADORGeneratedInvoiceDocuments
    Inherits FileAttachmentBase

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    <Association("SOLLADORGeneratedInvoice-SOLLADORGeneratedInvoiceDocuments")>
    Public Property SOLLADORGeneratedInvoice() As SOLLADORGeneratedInvoice
        Get
            Return _SOLLADORGeneratedInvoice
        End Get
        Set(ByVal value As SOLLADORGeneratedInvoice)
            SetPropertyValue(Of SOLLADORGeneratedInvoice)("SOLLADORGeneratedInvoice", _SOLLADORGeneratedInvoice, value)
        End Set
    End Property
    Private _SOLLADORGeneratedInvoice As SOLLADORGeneratedInvoice
End Class
