' Persistent object holding the header of an incoming order acknowledgement, linked to one
' OrderInHeader and owning its rows and its per-VAT summary lines. When a new instance is created,
' it stamps the creation time and the current security user. RecalculateOrderInAcknowledgement
' rebuilds the summary lines. It deletes the existing ones, then groups the header's rows by VAT
' through a query on the supplied object space's session. For each group it creates one summary
' with netto, VAT and brutto amounts in both HUF and DEV, and finally saves the header.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base.General
Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Security

''' <summary>
''' NavigationItem(False) removes the navigation entry that DefaultClassOptions would add, and
''' CreatableItem(False) keeps the type out of the New-object list.
''' </summary>
<DefaultClassOptionsAttribute(), NavigationItemAttribute(False), DevExpress.Persistent.Base.CreatableItemAttribute(False)>
Public Class OrderInAcknowledgementHeader
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' AfterConstruction runs only for newly created objects, not for ones loaded from the
    ''' database, so both stamps are set once.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ObjectCreated = GeneralFunction.GetSQLTime(Session)
        ' The current user is fetched by key through this object's own Session, so the stored
        ' reference belongs to the same session as the header.
        UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
    End Sub

    Dim _OrderInHeader As OrderInHeader
    <Association("OrderInHeader-OrderInAcknowledgementHeader")>
    Public Property OrderInHeader() As OrderInHeader
        Get
            Return _OrderInHeader
        End Get
        Set(ByVal value As OrderInHeader)
            ' Because of the association, assigning a header here also updates that
            ' OrderInHeader's collection of acknowledgements.
            SetPropertyValue(Of OrderInHeader)("OrderInHeader", _OrderInHeader, value)
        End Set
    End Property

    Dim _DateCreated As Date
    Public Property DateCreated() As Date
        Get
            Return _DateCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("DateCreated", _DateCreated, value)
        End Set
    End Property

    Dim _DocumentNumber As String
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property


    Dim _ShipmentOption As ShipmentOption
    Public Property ShipmentOption() As ShipmentOption
        Get
            Return _ShipmentOption
        End Get
        Set(ByVal value As ShipmentOption)
            SetPropertyValue(Of ShipmentOption)("ShipmentOption", _ShipmentOption, value)
        End Set
    End Property

    Dim _PaymentOption As PaymentOption
    Public Property PaymentOption() As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue(Of PaymentOption)("PaymentOption", _PaymentOption, value)
        End Set
    End Property

    Dim _NoteHeader As String
    ''' <summary>
    ''' Size(-1) maps the note to an unlimited-length column instead of the default string size.
    ''' </summary>
    <Size(-1)>
    Public Property NoteHeader() As String
        Get
            Return _NoteHeader
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("NoteHeader", _NoteHeader, value)
        End Set
    End Property

    Dim _UserCreated As DevExpress.Persistent.BaseImpl.User
    ''' <summary>
    ''' NonCloneable keeps a cloned copy from inheriting the creator and creation time; the copy
    ''' gets its own values from AfterConstruction.
    ''' </summary>
    <NonCloneableAttribute()>
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Dim _ObjectCreated As Date
    <NonCloneableAttribute()>
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    <Association("OrderInAcknowledgementHeader-OrderInAcknowledgementRows"), VisibleInListViewAttribute(False)>
    Public ReadOnly Property OrderInAcknowledgementRows() As XPCollection(Of OrderInAcknowledgementRows)
        Get
            Return GetCollection(Of OrderInAcknowledgementRows)("OrderInAcknowledgementRows")
        End Get
    End Property

    <Association("OrderInAcknowledgementHeader-OrderInAcknowledgementVAT"), VisibleInListViewAttribute(False)>
    Public ReadOnly Property OrderInAcknowledgementVAT() As XPCollection(Of OrderInAcknowledgementVAT)
        Get
            Return GetCollection(Of OrderInAcknowledgementVAT)("OrderInAcknowledgementVAT")
        End Get
    End Property
    ''' <summary>
    ''' Deletion runs on this object's Session, while the query and the new objects use _ocur's
    ''' session, so the header is expected to belong to that object space.
    ''' </summary>
    Public Sub RecalculateOrderInAcknowledgement(_OrderInAcknowledgementHeader As OrderInAcknowledgementHeader, _ocur As DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim _vat As OrderInAcknowledgementVAT
        Session.Delete(_OrderInAcknowledgementHeader.OrderInAcknowledgementVAT)
        ' Rows with no VAT form their own group whose key is Nothing. Example: rows of 2×1000 and
        ' 1×500 HUF under the same VAT give AmountNettoHUF 2500.
        Dim groupPositions = From invoice In New XPQuery(Of OrderInAcknowledgementRows)(_ocur.Session)
                             Where invoice.OrderInAcknowledgementHeader.Oid = _OrderInAcknowledgementHeader.Oid
                             Group invoice By invoice.VAT Into g = Group
                             Select VAT, AmountNettoHUF = g.Sum(Function(inv) inv.FinalPriceHUF * inv.QTT), AmountNettoDEV = g.Sum(Function(inv) inv.FinalPriceDEV * inv.QTT)
        For Each item In groupPositions
            _vat = _ocur.CreateObject(Of OrderInAcknowledgementVAT)()
            _vat.OrderInAcknowledgementHeader = _OrderInAcknowledgementHeader
            _vat.VAT = item.VAT
            ' HUF amounts are rounded to whole units and DEV amounts to 2 decimals, with midpoints
            ' going away from zero, so 2.5 becomes 3.
            _vat.AmountNettoHUF = Math.Round(item.AmountNettoHUF, 0, MidpointRounding.AwayFromZero)
            ' If the group has no VAT, the VAT amount stays 0 and brutto equals netto.
            _vat.AmountVATHUF = 0
            If Not item.VAT Is Nothing Then
                ' VAT is computed from the already rounded netto using KeyValue as a multiplier.
                ' For example, 0.27 × 2500 gives 675, so brutto becomes 3175.
                _vat.AmountVATHUF = Math.Round(item.VAT.KeyValue * _vat.AmountNettoHUF, 0, MidpointRounding.AwayFromZero)
            End If
            _vat.AmountBruttoHUF = _vat.AmountNettoHUF + _vat.AmountVATHUF
            _vat.AmountNettoDEV = Math.Round(item.AmountNettoDEV, 2, MidpointRounding.AwayFromZero)
            _vat.AmountVATDEV = 0
            If Not item.VAT Is Nothing Then
                _vat.AmountVATDEV = Math.Round(item.VAT.KeyValue * _vat.AmountNettoDEV, 2, MidpointRounding.AwayFromZero)
            End If
            _vat.AmountBruttoDEV = _vat.AmountNettoDEV + _vat.AmountVATDEV
            _vat.Save()
            _OrderInAcknowledgementHeader.OrderInAcknowledgementVAT.Add(_vat)
        Next
        ' The header is saved after all summaries are added, so the rebuilt set is persisted with
        ' it.
        _OrderInAcknowledgementHeader.Save()
    End Sub
End Class
