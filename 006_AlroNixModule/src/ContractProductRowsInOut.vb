Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Validation

''' <summary>
''' A link between an incoming and an outgoing contract product row, carrying one quantity for both
''' sides.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class ContractProductRowsInOut
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' In this method you can initialize the properties of a newly created persistent object.
    End Sub

    ''' <summary>
    ''' Unlike the event record, a single QTT serves as both the in and out quantity.
    ''' </summary>
    Private _QTT As Double

    Public Property QTT As Double
        Get
            Return _QTT
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)
        End Set
    End Property

    Private _ContractProductRowsIn As ContractProductRows
    Public Property ContractProductRowsIn() As ContractProductRows
        Get
            Return _ContractProductRowsIn
        End Get
        Set(ByVal Value As ContractProductRows)
            SetPropertyValue(Of ContractProductRows)("ContractProductRowsIn", _ContractProductRowsIn, Value)
        End Set
    End Property

    Private _ContractProductRowsOut As ContractProductRows
    Public Property ContractProductRowsOut() As ContractProductRows
        Get
            Return _ContractProductRowsOut
        End Get
        Set(ByVal Value As ContractProductRows)
            SetPropertyValue(Of ContractProductRows)("ContractProductRowsOut", _ContractProductRowsOut, Value)
        End Set
    End Property


    ''' <summary>
    ''' Only this link is deleted. The ContractProductRows it references are not touched.
    ''' </summary>
    Public Sub RemoveRows()
        Me.Delete()

    End Sub

End Class
