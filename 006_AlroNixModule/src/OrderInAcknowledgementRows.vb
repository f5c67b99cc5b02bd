' Defines one persisted row of an order acknowledgement, stored through XPO as a child of an
' OrderInAcknowledgementHeader. A row holds its position and grouping texts, a description, the
' quantity with units, quality option and VAT, and prices kept in HUF and DEV variants. It can
' also point back to the incoming order row it came from, either an OrderInRows or an
' OrderInRowsOther. Every property setter goes through SetPropertyValue, so changes are tracked by
' the session and change notifications reach the UI.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' The class is part of the application model, but NavigationItem(False) keeps it out of the
''' navigation bar and CreatableItem(False) keeps it out of the global New menu, so rows are only
''' created through their header or in code.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class OrderInAcknowledgementRows
    Inherits BaseObject
    ''' <summary>
    ''' XPO needs the session to load and save the object, so every construction path, including
    ''' loading from the database, passes through here.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' XPO calls this only for newly created objects, not for loaded ones, so defaults for new rows
    ''' belong here; at present it only runs the base logic.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _OrderInAcknowledgementHeader As OrderInAcknowledgementHeader
    ''' <summary>
    ''' The association name must match the string on the header's collection side, and XPO keeps
    ''' both ends in step: assigning a header adds the row to that header's row collection, and
    ''' assigning Nothing removes it.
    ''' </summary>
    <Association("OrderInAcknowledgementHeader-OrderInAcknowledgementRows", GetType(OrderInAcknowledgementHeader))>
    Public Property OrderInAcknowledgementHeader As OrderInAcknowledgementHeader
        Get
            Return _OrderInAcknowledgementHeader
        End Get
        Set(value As OrderInAcknowledgementHeader)
            ' SetPropertyValue compares the new value with the field, stores it and raises the
            ' change notification, so the object is marked modified and saved on the next commit.
            SetPropertyValue(Of OrderInAcknowledgementHeader)("OrderInAcknowledgementHeader", _OrderInAcknowledgementHeader, value)
        End Set
    End Property

    Private _RowIndex As Long
    Public Property RowIndex As Long
        Get
            Return _RowIndex
        End Get
        Set(value As Long)
            SetPropertyValue(Of Long)("RowIndex", _RowIndex, value)
        End Set
    End Property

    Private _RowGroup1 As String
    Public Property RowGroup1 As String
        Get
            Return _RowGroup1
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("RowGroup1", _RowGroup1, value)
        End Set
    End Property

    Private _RowGroup2 As String
    Public Property RowGroup2 As String
        Get
            Return _RowGroup2
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("RowGroup2", _RowGroup2, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Size(-1) maps Description to an unlimited-length column, while the other strings keep XPO's
    ''' default size.
    ''' </summary>
    <Size(-1)>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    Private _QTT As Double
    Public Property QTT As Double
        Get
            Return _QTT
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)
        End Set
    End Property

    Private _Units As Units
    Public Property Units As Units
        Get
            Return _Units
        End Get
        Set(value As Units)
            SetPropertyValue(Of Units)("Units", _Units, value)
        End Set
    End Property

    Private _QualityOption As QualityOption
    Public Property QualityOption As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(value As QualityOption)
            SetPropertyValue(Of QualityOption)("QualityOption", _QualityOption, value)
        End Set
    End Property

    Private _VAT As VAT
    Public Property VAT As VAT
        Get
            Return _VAT
        End Get
        Set(value As VAT)
            SetPropertyValue(Of VAT)("VAT", _VAT, value)
        End Set
    End Property

    ''' <summary>
    ''' The sum and final prices in both currencies are plain stored values; this class derives none
    ''' of them from QTT or from each other, so the code filling a row must set them consistently.
    ''' </summary>
    Private _SumPriceHUF As Double
    Public Property SumPriceHUF As Double
        Get
            Return _SumPriceHUF
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("SumPriceHUF", _SumPriceHUF, value)
        End Set
    End Property

    Private _SumPriceDEV As Double
    Public Property SumPriceDEV As Double
        Get
            Return _SumPriceDEV
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("SumPriceDEV", _SumPriceDEV, value)
        End Set
    End Property

    Private _FinalPriceDEV As Double
    Public Property FinalPriceDEV As Double
        Get
            Return _FinalPriceDEV
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("FinalPriceDEV", _FinalPriceDEV, value)
        End Set
    End Property

    Private _FinalPriceHUF As Double
    Public Property FinalPriceHUF As Double
        Get
            Return _FinalPriceHUF
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("FinalPriceHUF", _FinalPriceHUF, value)
        End Set
    End Property

    ''' <summary>
    ''' An unset date holds Date.MinValue rather than Nothing, because Date is a value type.
    ''' </summary>
    Private _DateExecution As Date
    Public Property DateExecution As Date
        Get
            Return _DateExecution
        End Get
        Set(value As Date)
            SetPropertyValue(Of Date)("DateExecution", _DateExecution, value)
        End Set
    End Property

    ''' <summary>
    ''' These two references carry no Association attribute, so the referenced rows get no
    ''' back-collection of acknowledgement rows.
    ''' </summary>
    Private _OrderInRows As OrderInRows
    Public Property OrderInRows As OrderInRows
        Get
            Return _OrderInRows
        End Get
        Set(value As OrderInRows)
            SetPropertyValue(Of OrderInRows)("OrderInRows", _OrderInRows, value)
        End Set
    End Property

    Private _OrderInRowsOther As OrderInRowsOther
    Public Property OrderInRowsOther As OrderInRowsOther
        Get
            Return _OrderInRowsOther
        End Get
        Set(value As OrderInRowsOther)
            SetPropertyValue(Of OrderInRowsOther)("OrderInRowsOther", _OrderInRowsOther, value)
        End Set
    End Property
End Class
