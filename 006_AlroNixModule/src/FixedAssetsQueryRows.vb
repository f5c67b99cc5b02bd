' Persistent result line of a fixed-asset query, linking one FixedAssetsCard to its
' FixedAssetsQueryHeader and holding the HUF amounts taken for that card as of the header's
' closing date. The generate action in FixedAssetsQueryVC produces these rows: on each run it
' deletes a header's existing rows and creates one new row per matching card. Amounts ending in A
' are filled from the plan row's accounting balance, and those ending in T from its tax balance.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<DeferredDeletion(False)> _
Public Class FixedAssetsQueryRows
    Inherits BaseObject

    Private _FixedAssetsQueryHeader As FixedAssetsQueryHeader
    ''' <summary>
    ''' The generator sets this once, when it creates the row, giving one row per card per run.
    ''' </summary>
    Private _FixedAssetsCard As FixedAssetsCard
    ''' <summary>
    ''' Copied from the BruttoHUFBallance of the card's latest qualifying plan row; it stays 0 when
    ''' the card has no plan row of type 1 or 3 dated up to the closing date.
    ''' </summary>
    Private _AmountHUFBrutto As Double
    Private _AmountHUFBruttoTerminal As Double
    ''' <summary>
    ''' The generator derives this as AmountHUFBrutto minus AmountHUFNettoA; for example, a gross of
    ''' 1,000,000 and an accounting net of 750,000 give 250,000.
    ''' </summary>
    Private _AmountHUFDecrepationA As Double
    Private _AmountHUFDecrepationTerminalA As Double
    ''' <summary>
    ''' Copied from the plan row's NettoHUFBallanceACC.
    ''' </summary>
    Private _AmountHUFNettoA As Double
    ''' <summary>
    ''' Same derivation on the tax side, AmountHUFBrutto minus AmountHUFNettoT, so a gross of
    ''' 1,000,000 with a tax net of 600,000 gives 400,000.
    ''' </summary>
    Private _AmountHUFDecrepationT As Double
    Private _AmountHUFDecrepationTerminalT As Double
    ''' <summary>
    ''' Copied from the plan row's NettoHUFBallanceTAX.
    ''' </summary>
    Private _AmountHUFNettoT As Double
    Private _AmountHUFDevelopmentReserve As Double

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Association end paired with FixedAssetsQueryHeader.FixedAssetsQueryRows; setting it adds the
    ''' row to that header's collection.
    ''' </summary>
    <Association("FixedAssetsQueryHeader-FixedAssetsQueryRows", GetType(FixedAssetsQueryHeader))> _
    Public Property FixedAssetsQueryHeader() As FixedAssetsQueryHeader
        Get
            Return _FixedAssetsQueryHeader
        End Get
        Set(ByVal value As FixedAssetsQueryHeader)
            SetPropertyValue(Of FixedAssetsQueryHeader)("FixedAssetsQueryHeader", _FixedAssetsQueryHeader, value)
        End Set
    End Property

    Public Property FixedAssetsCard() As FixedAssetsCard
        Get
            Return _FixedAssetsCard
        End Get
        Set(ByVal value As FixedAssetsCard)
            SetPropertyValue(Of FixedAssetsCard)("FixedAssetsCard", _FixedAssetsCard, value)
        End Set
    End Property

    Public Property AmountHUFBrutto() As Double
        Get
            Return _AmountHUFBrutto
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUFBrutto", _AmountHUFBrutto, value)
        End Set
    End Property

    Public Property AmountHUFBruttoTerminal() As Double
        Get
            Return _AmountHUFBruttoTerminal
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUFBruttoTerminal", _AmountHUFBruttoTerminal, value)
        End Set
    End Property

    Public Property AmountHUFDecrepationA() As Double
        Get
            Return _AmountHUFDecrepationA
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUFDecrepationA", _AmountHUFDecrepationA, value)
        End Set
    End Property

    Public Property AmountHUFDecrepationTerminalA() As Double
        Get
            Return _AmountHUFDecrepationTerminalA
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUFDecrepationTerminalA", _AmountHUFDecrepationTerminalA, value)
        End Set
    End Property

    Public Property AmountHUFNettoA() As Double
        Get
            Return _AmountHUFNettoA
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUFNettoA", _AmountHUFNettoA, value)
        End Set
    End Property

    Public Property AmountHUFDecrepationT() As Double
        Get
            Return _AmountHUFDecrepationT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUFDecrepationT", _AmountHUFDecrepationT, value)
        End Set
    End Property

    Public Property AmountHUFDecrepationTerminalT() As Double
        Get
            Return _AmountHUFDecrepationTerminalT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUFDecrepationTerminalT", _AmountHUFDecrepationTerminalT, value)
        End Set
    End Property

    Public Property AmountHUFNettoT() As Double
        Get
            Return _AmountHUFNettoT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUFNettoT", _AmountHUFNettoT, value)
        End Set
    End Property

    Public Property AmountHUFDevelopmentReserve() As Double
        Get
            Return _AmountHUFDevelopmentReserve
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUFDevelopmentReserve", _AmountHUFDevelopmentReserve, value)
        End Set
    End Property
End Class
