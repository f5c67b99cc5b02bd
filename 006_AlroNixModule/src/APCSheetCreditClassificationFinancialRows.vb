' A persistent detail row in the credit classification financial rows of an APCSheetHeader. It
' holds a short name and two HUF amounts. Because it is hidden from navigation and not creatable
' on its own, it is reached only through its header.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class APCSheetCreditClassificationFinancialRows
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _APCSheetHeader As APCSheetHeader

    ''' <summary>
    ''' Assigning a header here also adds the row to that header's collection, and setting Nothing
    ''' detaches it. The name must match the header's side of the association.
    ''' </summary>
    <Association("APCSheetHeader-APCSheetCreditClassificationFinancialRows", GetType(APCSheetHeader))>
    <VisibleInListView(False)>
    Public Property APCSheetHeader As APCSheetHeader
        Get
            Return _APCSheetHeader
        End Get
        Set(value As APCSheetHeader)
            SetPropertyValue(Of APCSheetHeader)("APCSheetHeader", _APCSheetHeader, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored exactly as assigned; nothing here keeps row indexes unique or consecutive within a
    ''' header.
    ''' </summary>
    Private _RowIndex As Long
    Public Property RowIndex As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("RowIndex", _RowIndex, value)
        End Set
    End Property
    Private _ShortName As String
    <Size(255)>
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    ''' <summary>
    ''' Amounts are plain Double values with no rounding or sign checks applied in the setter.
    ''' </summary>
    Private _AmountHUF1 As Double
    Public Property AmountHUF1 As Double
        Get
            Return _AmountHUF1
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUF1", _AmountHUF1, value)
        End Set
    End Property
    Private _AmountHUF2 As Double
    Public Property AmountHUF2 As Double
        Get
            Return _AmountHUF2
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUF2", _AmountHUF2, value)
        End Set
    End Property
End Class
