' Persistent comparison line under a VATCompare. It carries a VAT code, partner type, VAT and
' execution dates, document number, customer, note and pay mode, plus output and input VAT amounts
' and their bases from a source and a destination side. The read-only difference properties are
' not stored; they are recomputed on every read from the eight stored amounts. Output differences
' subtract source from destination, while input differences subtract destination from source.
' SumTotal_Difference combines only the two VAT differences, not the bases.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.Xpo.DB
Imports DevExpress.Xpo.Metadata
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Security

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<DeferredDeletion(False)> _
Public Class VATCompareDetail
    Inherits BaseObject

    Private _VATCompare As VATCompare
    Private _VAT As VAT
    Private _PartnerType As ePartnerType
    Private _DateVAT As Date
    Private _DateExecution As Date
    Private _DocumentNumber As String
    Private _Customers As Customers
    Private _Note As String
    Private _PayMode As ePayMode
    Private _AmountVATOut_Source As Double
    Private _AmountVATIn_Source As Double
    Private _AmountVATOutBase_Source As Double
    Private _AmountVATInBase_Source As Double
    Private _AmountVATOut_Destination As Double
    Private _AmountVATIn_Destination As Double
    Private _AmountVATOutBase_Destination As Double
    Private _AmountVATInBase_Destination As Double

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' This named association matches VATCompare.VATCompareDetail, so assigning a parent adds this
    ''' row to its collection. DeferredDeletion(False) makes deleting a row physical.
    ''' </summary>
    <Association("VATCompare-VATCompareDetail", GetType(VATCompare))> _
    Public Property VATCompare() As VATCompare
        Get
            Return _VATCompare
        End Get
        Set(ByVal value As VATCompare)
            SetPropertyValue(Of VATCompare)("VATCompare", _VATCompare, value)
        End Set
    End Property

    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue(Of VAT)("VAT", _VAT, value)
        End Set
    End Property

    ''' <summary>
    ''' Enum fields hold 0 until assigned, so a new row starts PartnerType and PayMode at whichever
    ''' member has value 0.
    ''' </summary>
    Public Property PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue(Of ePartnerType)("PartnerType", _PartnerType, value)
        End Set
    End Property

    ''' <summary>
    ''' The dates use the untyped SetPropertyValue overload, and an unset date reads as Date's
    ''' default value.
    ''' </summary>
    Public Property DateVAT() As Date
        Get
            Return _DateVAT
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateVAT", _DateVAT, value)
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

    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property

    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    ''' <summary>
    ''' Size(900) widens the column beyond XPO's default string length. DocumentNumber has no Size
    ''' and keeps the default.
    ''' </summary>
    <Size(900)> _
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Note", _Note, value)
        End Set
    End Property

    Public Property PayMode() As ePayMode
        Get
            Return _PayMode
        End Get
        Set(ByVal value As ePayMode)
            SetPropertyValue(Of ePayMode)("PayMode", _PayMode, value)
        End Set
    End Property

    ''' <summary>
    ''' These are the source amounts, each paired by name with a _Destination property below. Unset
    ''' amounts read as 0 in the differences.
    ''' </summary>
    Public Property AmountVATOut_Source() As Double
        Get
            Return _AmountVATOut_Source
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATOut_Source", _AmountVATOut_Source, value)
        End Set
    End Property

    Public Property AmountVATIn_Source() As Double
        Get
            Return _AmountVATIn_Source
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATIn_Source", _AmountVATIn_Source, value)
        End Set
    End Property

    Public Property AmountVATOutBase_Source() As Double
        Get
            Return _AmountVATOutBase_Source
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATOutBase_Source", _AmountVATOutBase_Source, value)
        End Set
    End Property

    Public Property AmountVATInBase_Source() As Double
        Get
            Return _AmountVATInBase_Source
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATInBase_Source", _AmountVATInBase_Source, value)
        End Set
    End Property

    Public Property AmountVATOut_Destination() As Double
        Get
            Return _AmountVATOut_Destination
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATOut_Destination", _AmountVATOut_Destination, value)
        End Set
    End Property

    Public Property AmountVATIn_Destination() As Double
        Get
            Return _AmountVATIn_Destination
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATIn_Destination", _AmountVATIn_Destination, value)
        End Set
    End Property

    Public Property AmountVATOutBase_Destination() As Double
        Get
            Return _AmountVATOutBase_Destination
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATOutBase_Destination", _AmountVATOutBase_Destination, value)
        End Set
    End Property

    Public Property AmountVATInBase_Destination() As Double
        Get
            Return _AmountVATInBase_Destination
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATInBase_Destination", _AmountVATInBase_Destination, value)
        End Set
    End Property

    ''' <summary>
    ''' Destination minus source: source 100 and destination 130 give 30. A positive value means the
    ''' destination shows more output VAT.
    ''' </summary>
    Public ReadOnly Property AmountVATOut_Difference() As Double
        Get
            Return AmountVATOut_Destination - AmountVATOut_Source
        End Get
    End Property

    ''' <summary>
    ''' The sign is reversed relative to the output difference, source minus destination: source 50
    ''' and destination 40 give 10.
    ''' </summary>
    Public ReadOnly Property AmountVATIn_Difference() As Double
        Get
            Return AmountVATIn_Source - AmountVATIn_Destination
        End Get
    End Property


    ''' <summary>
    ''' Base counterpart of AmountVATOut_Difference, with the same destination-minus-source order.
    ''' </summary>
    Public ReadOnly Property AmountVATOutBase_Difference() As Double
        Get
            Return AmountVATOutBase_Destination - AmountVATOutBase_Source
        End Get
    End Property

    ''' <summary>
    ''' Base counterpart of AmountVATIn_Difference, with the same source-minus-destination order.
    ''' </summary>
    Public ReadOnly Property AmountVATInBase_Difference() As Double
        Get
            Return AmountVATInBase_Source - AmountVATInBase_Destination
        End Get
    End Property

   ''' <summary>
   ''' Output difference minus input difference, which works out to (destination out + destination
   ''' in) minus (source out + source in). With the numbers above, 30 - 10 = 20, and (130 + 40) -
   ''' (100 + 50) = 20. Base amounts play no part.
   ''' </summary>
   Public ReadOnly Property SumTotal_Difference() As Double
        Get
            Return AmountVATOut_Difference - AmountVATIn_Difference
        End Get
    End Property
End Class
