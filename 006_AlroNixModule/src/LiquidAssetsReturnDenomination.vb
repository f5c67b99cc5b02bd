Imports System
Imports System.Linq
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base.General

''' <summary>
''' This line is not offered in the New menu or navigation; it is reached through its header's
''' collection.
''' </summary>
<DefaultClassOptions(), CreatableItem(False), NavigationItem(False)>
Public Class LiquidAssetsReturnDenomination
    Inherits BaseObject ' Inherit from a different class to provide a custom primary key, concurrency and deletion behavior, etc. (https://documentation.devexpress.com/eXpressAppFramework/CustomDocument113146.aspx).
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' if (!IsLoading){
        '    It is now OK to place your initialization code here.
        ' }
        ' or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here (https://documentation.devexpress.com/eXpressAppFramework/CustomDocument112834.aspx).
    End Sub


    Dim _LiquidAssetsReturnHeader As LiquidAssetsReturnHeader
    ''' <summary>
    ''' This association pairs with the matching collection on LiquidAssetsReturnHeader, so the
    ''' name string must stay identical on both sides.
    ''' </summary>
    <Association("LiquidAssetsReturnHeader-LiquidAssetsReturnDenomination", GetType(LiquidAssetsReturnHeader))>
    Public Property LiquidAssetsReturnHeader() As LiquidAssetsReturnHeader
        Get
            Return _LiquidAssetsReturnHeader
        End Get
        Set(value As LiquidAssetsReturnHeader)
            SetPropertyValue("LiquidAssetsReturnHeader", _LiquidAssetsReturnHeader, value)
        End Set
    End Property

    ''' <summary>
    ''' Set Denomination before DenominationValue; changing Denomination afterwards does not
    ''' recompute SumValue.
    ''' </summary>
    Dim _Denomination As String
    Public Property Denomination() As String
        Get
            Return _Denomination
        End Get
        Set(value As String)
            SetPropertyValue("Denomination", _Denomination, value)
        End Set
    End Property

    Dim _DenominationValue As Double
    Public Property DenominationValue() As Double
        Get
            Return _DenominationValue
        End Get
        Set(value As Double)
            SetPropertyValue("DenominationValue", _DenominationValue, value)
            ' The sum is recomputed only on user edits, so values read from the database or
            ' written while saving keep the stored SumValue.
            If Session.IsObjectsSaving = False And Session.IsObjectsLoading = False Then
                ' Matching is exact text, including the space in thousands; a Denomination of
                ' Nothing or any other spelling, such as "20000", leaves SumValue unchanged.
                Select Case Denomination
                    Case "20 000"
                        SumValue = 20000 * DenominationValue
                    Case "10 000"
                        SumValue = 10000 * DenominationValue
                    Case "5 000"
                        SumValue = 5000 * DenominationValue
                    Case "2 000"
                        SumValue = 2000 * DenominationValue
                    Case "1 000"
                        SumValue = 1000 * DenominationValue
                    Case "500"
                        SumValue = 500 * DenominationValue
                    Case "200"
                        SumValue = 200 * DenominationValue
                    Case "100"
                        SumValue = 100 * DenominationValue
                    Case "50"
                        SumValue = 50 * DenominationValue
                    Case "20"
                        SumValue = 20 * DenominationValue
                    Case "10"
                        SumValue = 10 * DenominationValue
                    Case "5"
                        SumValue = 5 * DenominationValue
                    Case "2"
                        SumValue = 2 * DenominationValue
                    Case "1"
                        SumValue = 1 * DenominationValue
                    ' Cent coins give fractional sums: 7 of "20 cent" gives 1.4.
                    Case "50 cent"
                        SumValue = 0.5 * DenominationValue
                    Case "20 cent"
                        SumValue = 0.2 * DenominationValue
                    Case "10 cent"
                        SumValue = 0.1 * DenominationValue
                    Case "5 cent"
                        SumValue = 0.05 * DenominationValue
                    Case "2 cent"
                        SumValue = 0.02 * DenominationValue
                    Case "1 cent"
                        SumValue = 0.01 * DenominationValue
                End Select
            End If

        End Set
    End Property

    ''' <summary>
    ''' Set directly by the Select in DenominationValue, or by any other
    ''' caller of this setter.
    ''' </summary>
    Dim _SumValue As Double
    Public Property SumValue() As Double
        Get
            Return _SumValue
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumValue", _SumValue, value)
        End Set
    End Property

    Dim _Idx As Long
    Public Property Idx() As Long
        Get
            Return _Idx
        End Get
        Set(value As Long)
            SetPropertyValue("Idx", _Idx, value)
        End Set
    End Property


End Class
