' Keeps one row of a fixed-asset card's plan as a persistent XPO object, linked to its
' FixedAssetsCard through a two-way association. Each row records a period (DateFrom, DateTo), an
' execution date, a row type, a termination reason, and parallel figures for accounting (ACC) and
' tax (TAX). These figures are day counts, keys, daily depreciation, depreciation amounts and net
' balances, along with gross, salvage and termination HUF values. The class computes none of
' these; they are stored exactly as other code assigns them. A newly constructed row starts with
' IsModified set to False.
Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Xpo.DB.Helpers

<DefaultClassOptions(), _
  NavigationItem(False), CreatableItem(False)> _
Public Class FixedAssetsCardPlanRows
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' XPO calls AfterConstruction only for objects created in code, not for rows loaded from the
    ''' database, so loaded rows keep their stored IsModified value.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        Me.IsModified = False
    End Sub

    Private _FixedAssetsCard As FixedAssetsCard
    ''' <summary>
    ''' The name pairs with FixedAssetsCard.FixedAssetsCardPlanRows. Setting this property moves the
    ''' row into that card's collection, and setting it to Nothing takes the row out.
    ''' </summary>
    <Association("FixedAssetsCard-FixedAssetsCardPlanRows", GetType(FixedAssetsCard))> _
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public Property FixedAssetsCard() As FixedAssetsCard
        Get
            Return _FixedAssetsCard
        End Get
        Set(ByVal value As FixedAssetsCard)
            SetPropertyValue("FixedAssetsCard", _FixedAssetsCard, value)
        End Set
    End Property

    ''' <summary>
    ''' Nothing in this class checks that RowIndex is unique or in sequence within a card; that
    ''' ordering is left to the code that fills the rows.
    ''' </summary>
    Private _RowIndex As Int64
    Public Property RowIndex() As Int64
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Int64)
            SetPropertyValue("RowIndex", _RowIndex, value)
        End Set
    End Property

    Private _FixedAssetsCardPlanRowsType As eFixedAssetsCardPlanRowsType
    Public Property FixedAssetsCardPlanRowsType() As eFixedAssetsCardPlanRowsType
        Get
            Return _FixedAssetsCardPlanRowsType
        End Get
        Set(ByVal value As eFixedAssetsCardPlanRowsType)
            SetPropertyValue("FixedAssetsCardPlanRowsType", _FixedAssetsCardPlanRowsType, value)
        End Set
    End Property

    Private _FixedAssetsTerminalReason As eFixedAssetsTerminalReason
    Public Property FixedAssetsTerminalReason() As eFixedAssetsTerminalReason
        Get
            Return _FixedAssetsTerminalReason
        End Get
        Set(ByVal value As eFixedAssetsTerminalReason)
            SetPropertyValue("FixedAssetsTerminalReason", _FixedAssetsTerminalReason, value)
        End Set
    End Property

    ''' <summary>
    ''' The backing field is named _DatedFrom, but the name passed to SetPropertyValue is
    ''' "DateFrom", which matches the property. Changing that string would send change notifications
    ''' under a name that no property has.
    ''' </summary>
    Private _DatedFrom As Date
    Public Property DateFrom() As Date
        Get
            Return _DatedFrom
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateFrom", _DatedFrom, value)
        End Set
    End Property

    Private _DateTo As Date
    Public Property DateTo() As Date
        Get
            Return _DateTo
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateTo", _DateTo, value)
        End Set
    End Property

    Private _DateExecution As Date
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    ''' <summary>
    ''' Day counts are kept separately for accounting (ACC) and tax (TAX). Each ACC field has a TAX
    ''' partner, so an edit to one side needs the matching edit to the other.
    ''' </summary>
    Private _DayCountACC As Int64
    Public Property DayCountACC() As Int64
        Get
            Return _DayCountACC
        End Get
        Set(ByVal value As Int64)
            SetPropertyValue("DayCountACC", _DayCountACC, value)
        End Set
    End Property

    Private _DayCountTAX As Int64
    Public Property DayCountTAX() As Int64
        Get
            Return _DayCountTAX
        End Get
        Set(ByVal value As Int64)
            SetPropertyValue("DayCountTAX", _DayCountTAX, value)
        End Set
    End Property

    ''' <summary>
    ''' KeyTax and KeyACC are plain Double values that are stored as given; nothing here limits
    ''' their range.
    ''' </summary>
    Private _KeyTax As Double
    Public Property KeyTax() As Double
        Get
            Return _KeyTax
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("KeyTax", _KeyTax, value)
        End Set
    End Property

    Private _KeyACC As Double
    Public Property KeyACC() As Double
        Get
            Return _KeyACC
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("KeyACC", _KeyACC, value)
        End Set
    End Property

    ''' <summary>
    ''' The daily depreciation figures are stored and not derived here from the keys, day counts or
    ''' amounts, so changing one field does not update the others.
    ''' </summary>
    Private _DayDecrepationTAX As Double
    Public Property DayDecrepationTAX() As Double
        Get
            Return _DayDecrepationTAX
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DayDecrepationTAX", _DayDecrepationTAX, value)
        End Set
    End Property

    Private _DayDecrepationACC As Double
    Public Property DayDecrepationACC() As Double
        Get
            Return _DayDecrepationACC
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DayDecrepationACC", _DayDecrepationACC, value)
        End Set
    End Property

    ''' <summary>
    ''' Salvage and gross amounts each come as a pair: a value for the row and a "Ballance" value.
    ''' Both parts are set from outside.
    ''' </summary>
    Private _SalvageHUF As Double
    Public Property SalvageHUF() As Double
        Get
            Return _SalvageHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SalvageHUF", _SalvageHUF, value)
        End Set
    End Property

    Private _SalvageHUFBallance As Double
    Public Property SalvageHUFBallance() As Double
        Get
            Return _SalvageHUFBallance
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SalvageHUFBallance", _SalvageHUFBallance, value)
        End Set
    End Property

    Private _BruttoHUF As Double
    Public Property BruttoHUF() As Double
        Get
            Return _BruttoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BruttoHUF", _BruttoHUF, value)
        End Set
    End Property

    Private _BruttoHUFBallance As Double
    Public Property BruttoHUFBallance() As Double
        Get
            Return _BruttoHUFBallance
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BruttoHUFBallance", _BruttoHUFBallance, value)
        End Set
    End Property

    ''' <summary>
    ''' The accounting depreciation and its net balance sit next to the tax pair below; this class
    ''' does not tie the net balances to the gross or depreciation fields.
    ''' </summary>
    Private _DecrepationHUFACC As Double
    Public Property DecrepationHUFACC() As Double
        Get
            Return _DecrepationHUFACC
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DecrepationHUFACC", _DecrepationHUFACC, value)
        End Set
    End Property

    Private _NettoHUFBallanceACC As Double
    Public Property NettoHUFBallanceACC() As Double
        Get
            Return _NettoHUFBallanceACC
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("NettoHUFBallanceACC", _NettoHUFBallanceACC, value)
        End Set
    End Property

    Private _DecrepationHUFTAX As Double
    Public Property DecrepationHUFTAX() As Double
        Get
            Return _DecrepationHUFTAX
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DecrepationHUFTAX", _DecrepationHUFTAX, value)
        End Set
    End Property

    Private _NettoHUFBallanceTAX As Double
    Public Property NettoHUFBallanceTAX() As Double
        Get
            Return _NettoHUFBallanceTAX
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("NettoHUFBallanceTAX", _NettoHUFBallanceTAX, value)
        End Set
    End Property

    ''' <summary>
    ''' The termination values sit alongside FixedAssetsTerminalReason, and, like the other amounts,
    ''' nothing here fills them in.
    ''' </summary>
    Private _BruttoHUFTerminal As Double
    Public Property BruttoHUFTerminal() As Double
        Get
            Return _BruttoHUFTerminal
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BruttoHUFTerminal", _BruttoHUFTerminal, value)
        End Set
    End Property

    Private _NettoHUFTerminalACC As Double
    Public Property NettoHUFTerminalACC() As Double
        Get
            Return _NettoHUFTerminalACC
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("NettoHUFTerminalACC", _NettoHUFTerminalACC, value)
        End Set
    End Property


    ''' <summary>
    ''' IsModified is only stored; this class sets it just once, to False, in AfterConstruction.
    ''' </summary>
    Private _IsModified As Boolean
    Public Property IsModified() As Boolean
        Get
            Return _IsModified
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsModified", _IsModified, value)
        End Set
    End Property

End Class
