' Stores a link from an incoming order row to an outgoing order row, together with the quantity
' QTT_To. The OrderOutRows lookup is narrowed by the product of the chosen OrderInRows.
' OrderInRows therefore has to be set first for the lookup to list matching rows.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class OrderInTo
    Inherits BaseObject

#Region "Constructor"
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

#End Region

#Region "Fields"
    Dim _OrderInRows As OrderInRows
    Dim _OrderOutRows As OrderOutRows
    Dim _QTT_To As Double
#End Region

#Region "Properties"
    Public Property OrderInRows As OrderInRows
        Get
            Return _OrderInRows
        End Get
        Set(value As OrderInRows)
            SetPropertyValue("OrderInRows", _OrderInRows, value)
        End Set
    End Property

    <DataSourceCriteria("Products='@This.OrderInRows.Products'")>
    Public Property OrderOutRows As OrderOutRows
        Get
            Return _OrderOutRows
        End Get
        Set(value As OrderOutRows)
            SetPropertyValue("OrderOutRows", _OrderOutRows, value)
        End Set
    End Property

    ''' <summary>
    ''' The quantity is a plain Double with no range check here, so 0 or negative values are stored
    ''' as given.
    ''' </summary>
    Public Property QTT_To As Double
        Get
            Return _QTT_To
        End Get
        Set(value As Double)
            SetPropertyValue("QTT_To", _QTT_To, value)
        End Set
    End Property

#End Region

#Region "Metodi"

#End Region

End Class
