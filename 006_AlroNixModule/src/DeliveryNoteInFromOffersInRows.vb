' Two persistent XPO classes form a header-and-rows object for building an incoming delivery note
' from incoming offer rows. The header holds the source offer header and a required delivery note
' type, and owns its rows through a two-way association. Each row points back to its header, names
' one offer row and carries the quantity to process. Each row also reports how much of its offer
' row already appears on delivery note rows, using a database query that runs on every read.
Imports System
Imports System.Linq
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.ConditionalAppearance

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
<Appearance("DeliveryNoteInFromOffersInRowsHeader - Disable OfferInHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="OfferInHeader", Enabled:=False)> _
Public Class DeliveryNoteInFromOffersInRowsHeader
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _OfferInHeader As OfferInHeader
    Public Property OfferInHeader() As OfferInHeader
        Get
            Return _OfferInHeader
        End Get
        Set(ByVal value As OfferInHeader)
            SetPropertyValue("OfferInHeader", _OfferInHeader, value)
        End Set
    End Property

    Private _DeliveryNoteInType As DeliveryNoteInType
    ''' <summary>
    ''' Saving fails validation while no type is chosen.
    ''' </summary>
    <DevExpress.Persistent.Validation.RuleRequiredField("DeliveryNoteInFromOffersInRowsHeader.DeliveryNoteInType", DevExpress.Persistent.Validation.DefaultContexts.Save)> _
    Public Property DeliveryNoteInType() As DeliveryNoteInType
        Get
            Return _DeliveryNoteInType
        End Get
        Set(ByVal value As DeliveryNoteInType)
            SetPropertyValue("DeliveryNoteInType", _DeliveryNoteInType, value)
        End Set
    End Property

    ''' <summary>
    ''' XPO pairs this collection with the row's back-reference by the shared association name, so
    ''' the string must match on both sides; hidden from list views.
    ''' </summary>
    <Association("DeliveryNoteInFromOffersInRowsHeader-DeliveryNoteInFromOffersInRowsRows", GetType(DeliveryNoteInFromOffersInRowsRows)), VisibleInListView(False)> _
    Public ReadOnly Property DeliveryNoteInFromOffersInRowsRows() As XPCollection(Of DeliveryNoteInFromOffersInRowsRows)
        Get
            Return GetCollection(Of DeliveryNoteInFromOffersInRowsRows)("DeliveryNoteInFromOffersInRowsRows")
        End Get
    End Property

End Class

<DefaultClassOptions(), CreatableItem(False), NavigationItem(False)> _
Public Class DeliveryNoteInFromOffersInRowsRows
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _DeliveryNoteInFromOffersInRowsHeader As DeliveryNoteInFromOffersInRowsHeader
    ''' <summary>
    ''' Back-reference side of the header association; setting it links the row into that header's
    ''' collection.
    ''' </summary>
    <Association("DeliveryNoteInFromOffersInRowsHeader-DeliveryNoteInFromOffersInRowsRows", GetType(DeliveryNoteInFromOffersInRowsHeader))> _
    Public Property DeliveryNoteInFromOrderOutRowsHeader() As DeliveryNoteInFromOffersInRowsHeader
        Get
            Return _DeliveryNoteInFromOffersInRowsHeader
        End Get
        Set(ByVal value As DeliveryNoteInFromOffersInRowsHeader)
            SetPropertyValue("DeliveryNoteInFromOrderOutRowsHeader", _DeliveryNoteInFromOffersInRowsHeader, value)
        End Set
    End Property

    Private _OfferInRows As OfferInRows
    Public Property OfferInRows() As OfferInRows
        Get
            Return _OfferInRows
        End Get
        Set(ByVal value As OfferInRows)
            SetPropertyValue("OfferInRows", _OfferInRows, value)
        End Set
    End Property

    Private _QTT_Process As Double
    Public Property QTT_Process() As Double
        Get
            Return _QTT_Process
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Process", _QTT_Process, value)
        End Set
    End Property

    ''' <summary>
    ''' Sums QTT over all DeliveryNoteInRows whose OfferInRows is this row's offer row, so rows with
    ''' QTT 3 and 5 give 8 and no matching rows give 0; nothing is cached, so each read queries
    ''' again.
    ''' </summary>
    Public ReadOnly Property QTT_DeliveryNoteIn() As Double
        Get

            Dim _Sum As Double = 0

            ' After filtering, every remaining row shares the same OfferInRows, so grouping by it
            ' yields at most one group and the loop runs zero or one time.
            For Each row In New XPQuery(Of DeliveryNoteInRows)(Session) _
                        .Where(Function(_DNIR) _DNIR.OfferInRows Is OfferInRows) _
                        .GroupBy(Function(_DNIR) _DNIR.OfferInRows) _
                        .Select(Function(inv) New With {.QTT_Sum = inv.Sum(Function(i) i.QTT)})

                _Sum += row.QTT_Sum

            Next

            Return _Sum

        End Get
    End Property


End Class
