' Persistent XPO record that ties one InvoiceRows to a DeliveryNoteInRRFC, together with an
' execution date and a numeric RowType. Each property writes through SetPropertyValue, so the
' session tracks every change.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo.DB.Helpers
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

''' <summary>
''' DeferredDeletion(False) makes a delete remove the database row outright. Without it, the row
''' would only be marked through GCRecord and kept for a later purge.
''' </summary>
<DefaultClassOptions, DeferredDeletion(False), NavigationItem(False), CreatableItem(False)>
Public Class InvoiceRowsAverageArray
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _DeliveryNoteInRRFC As DeliveryNoteInRRFC
    Public Property DeliveryNoteInRRFC As DeliveryNoteInRRFC
        Get
            Return _DeliveryNoteInRRFC
        End Get

        Set(ByVal value As DeliveryNoteInRRFC)
            SetPropertyValue("DeliveryNoteInRRFC", _DeliveryNoteInRRFC, value)
        End Set
    End Property

    Private _InvoiceRows As InvoiceRows
    Public Property InvoiceRows As InvoiceRows
        Get
            Return _InvoiceRows
        End Get

        Set(ByVal value As InvoiceRows)
            SetPropertyValue("InvoiceRows", _InvoiceRows, value)
        End Set
    End Property


    Private _DateExecution As Date
    Public Property DateExecution As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    ''' <summary>
    ''' RowType is a plain Long here, unlike the enum-typed RowType on InvoiceHold, so any number is
    ''' accepted without a range check.
    ''' </summary>
    Private _RowType As Long
    Public Property RowType As Long
        Get
            Return _RowType
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("RowType", _RowType, value)
        End Set
    End Property
End Class
