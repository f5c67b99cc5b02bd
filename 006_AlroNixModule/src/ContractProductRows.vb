' Persists one product line of a contract, extending ContractRows with a product, an outgoing
' quantity, a link to its product header, a row index and an APC sheet reference. AddRows fills a
' new row from the header's row_ staging values, derives the controlling and payment option, and
' attaches the row to the contract's ContractRows. RemoveRows deletes the row. Setters go through
' SetPropertyValue so XPO tracks changes and raises notifications.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports System.ComponentModel.DataAnnotations
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Validation
<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class ContractProductRows
    Inherits ContractRows

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here.
    End Sub

    Private _Products As Products
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property

    Private _QTT_Out As Double
    Public Property QTT_Out() As Double
        Get
            Return _QTT_Out
        End Get
        Set(ByVal value As Double)
            ' This is the outgoing quantity. The aggregate queries subtract its sum from the
            ' summed QTT to get the free quantity.
            SetPropertyValue("QTT_Out", _QTT_Out, value)
        End Set
    End Property

    Private _ContractProductHeader As ContractProductHeader
    ''' <summary>
    ''' This is the many-to-one side of the header's ContractProductRows collection, and assigning
    ''' it keeps both ends of the association in step.
    ''' </summary>
    <Association("ContractProductHeader-ContractProductRows", GetType(ContractProductHeader))>
    Public Property ContractProductHeader() As ContractProductHeader
        Get
            Return _ContractProductHeader
        End Get
        Set(ByVal value As ContractProductHeader)
            SetPropertyValue("ContractProductHeader", _ContractProductHeader, value)
        End Set
    End Property

    Private _RowIndex As Int64
    Public Property RowIndex() As Int64
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Int64)
            SetPropertyValue("RowIndex", _RowIndex, value)
        End Set
    End Property

    Private _APCSheetByProducts As APCSheetByProducts
    Public Property APCSheetByProducts() As APCSheetByProducts
        Get
            Return _APCSheetByProducts
        End Get
        Set(ByVal value As APCSheetByProducts)
            SetPropertyValue("APCSheetByProducts", _APCSheetByProducts, value)
        End Set
    End Property


    Public Sub AddRows(ByVal _p_ContractProductHeader As ContractProductHeader)

        ' This must be set first because the Controlling assignment below reads the backing field
        ' _ContractProductHeader.
        ContractProductHeader = _p_ContractProductHeader

        If _p_ContractProductHeader.row_Products IsNot Nothing Then
            Products = _p_ContractProductHeader.row_Products
        Else
            ' Falls back to the referenced row's product. If row_Products and
            ' row_ContractProductRows are both Nothing, this throws a NullReferenceException.
            Products = _p_ContractProductHeader.row_ContractProductRows.Products
        End If

        QTT = _p_ContractProductHeader.row_QTT
        Units = _p_ContractProductHeader.row_Units
        VAT = _p_ContractProductHeader.row_VAT
        RowGroup1 = _p_ContractProductHeader.row_RowGroup1
        RowGroup2 = _p_ContractProductHeader.row_RowGroup2
        NettoPriceDEV = _p_ContractProductHeader.row_NettoPriceDEV
        NettoPriceHUF = _p_ContractProductHeader.row_NettoPriceHUF
        DateExecution = _p_ContractProductHeader.DateExecution
        ContractRowsType = eContractRowsType.eFix

        Controlling = _ContractProductHeader.ContractTemplate.Controlling

        ' The default is looked up on every call but used only when the header gives no payment
        ' option. If no default exists either, PaymentOption keeps its current value.
        Dim PaymentOp = Session.FindObject(Of PaymentOption)(CriteriaOperator.Parse("DefaultForBusinnes=True"))
        Contracts = _p_ContractProductHeader
        If _p_ContractProductHeader.row_PaymentOption IsNot Nothing Then
            PaymentOption = _p_ContractProductHeader.row_PaymentOption
        Else
            If PaymentOp IsNot Nothing Then
                PaymentOption = PaymentOp
            End If
        End If

        If _p_ContractProductHeader.row_Products IsNot Nothing Then
            ShortName = _p_ContractProductHeader.row_Products.ShortName
        Else
            ShortName = _p_ContractProductHeader.row_ContractProductRows.ShortName
        End If

        ' A collection of 0 or 1 rows gives index 0, and a collection of 3 rows gives index 2.
        If _p_ContractProductHeader.ContractProductRows.Count = 0 Then
            RowIndex = 0
        Else
            RowIndex = _p_ContractProductHeader.ContractProductRows.Count - 1
        End If

        APCSheetByProducts = _p_ContractProductHeader.row_APCSheetByProducts
        ' Also registers the row in the contract's ContractRows collection, separately from the
        ' ContractProductHeader association set above.
        Me.Contracts.ContractRows.Add(Me)

    End Sub


    Public Sub RemoveRows()
        ' Marks the object as deleted in its session. The deletion reaches the database when the
        ' session or unit of work commits.
        Me.Delete()
    End Sub


End Class
