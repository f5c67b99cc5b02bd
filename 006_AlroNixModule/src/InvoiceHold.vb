' Persistent XPO row holding one hold entry for an InvoiceHeader: its position, an eHoldRowType
' value, a payment date, a short name, and the paired AmountHUF/AmountDEV and
' BallanceHUF/BallanceDEV figures. Every setter goes through SetPropertyValue, so the owning
' Session sees each change and saves it with the object. The class attributes keep the type out of
' navigation and out of the New action.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo.DB.Helpers
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
Public Class InvoiceHold
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' AfterConstruction runs only for newly created objects, not for ones loaded from the
    ''' database. Nothing is set here, so a new row starts with a null header, RowIndex 0 and zero
    ''' amounts and balances.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub
    Private _InvoiceHeader As InvoiceHeader
    Public Property InvoiceHeader As InvoiceHeader
        Get
            Return _InvoiceHeader
        End Get
        Set(value As InvoiceHeader)
            SetPropertyValue("InvoiceHeader", _InvoiceHeader, value)
        End Set
    End Property

    Private _RowIndex As Long = 0
    Public Property RowIndex As Long
        Get
            Return _RowIndex
        End Get
        Set(value As Long)
            SetPropertyValue("RowIndex", _RowIndex, value)
        End Set
    End Property

    Private _RowType As eHoldRowType
    Public Property RowType As eHoldRowType
        Get
            Return _RowType
        End Get
        Set(value As eHoldRowType)
            SetPropertyValue("RowType", _RowType, value)
        End Set
    End Property

    ''' <summary>
    ''' Only the calendar day is kept: a value with a 14:30 time part is stored as midnight of the
    ''' same day.
    ''' </summary>
    Private _DatePayment As Date
    Public Property DatePayment As Date
        Get
            ' The getter also truncates, so a value loaded with a time part still reads as a whole
            ' day.
            Return _DatePayment.Date
        End Get
        Set(value As Date)
            SetPropertyValue("DatePayment", _DatePayment, value.Date)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _AmountHUF As Double
    Public Property AmountHUF As Double
        Get
            Return _AmountHUF
        End Get
        Set(value As Double)
            SetPropertyValue("AmountHUF", _AmountHUF, value)
        End Set
    End Property

    Private _AmountDEV As Double
    Public Property AmountDEV As Double
        Get
            Return _AmountDEV
        End Get
        Set(value As Double)
            SetPropertyValue("AmountDEV", _AmountDEV, value)
        End Set
    End Property

    Private _BallanceHUF As Double
    Public Property BallanceHUF As Double
        Get
            Return _BallanceHUF
        End Get
        Set(value As Double)
            SetPropertyValue("BallanceHUF", _BallanceHUF, value)
        End Set
    End Property

    Private _BallanceDEV As Double
    Public Property BallanceDEV As Double
        Get
            Return _BallanceDEV
        End Get
        Set(value As Double)
            SetPropertyValue("BallanceDEV", _BallanceDEV, value)
        End Set
    End Property

End Class
