' Child row of a Customers owner that pairs a WorkSheetType with the NumberGenerator used for it.
' Both references are required on save. Rows are not offered in navigation or the New menu, so
' they are edited through the owning customer's collection.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class CustomersNGCollectionWorkSheetType
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' The association name pairs this reference with the Customers-side collection. Assigning an
    ''' owner puts the row in that collection.
    ''' </summary>
    <Association("Customers-CustomersNGCollectionWorkSheetType", GetType(Customers))> _
    Public Property Customers() As Customers
        Get
            Return fCustomers
        End Get
        Set(ByVal Value As Customers)
            SetPropertyValue("Customers", fCustomers, Value)
        End Set
    End Property
    Dim fCustomers As Customers

    <RuleRequiredField("CustomersNGCollectionWorkSheetType-NumberGenerator", DefaultContexts.Save)> _
Public Property NumberGenerator() As NumberGenerator
        Get
            Return fNumberGenerator
        End Get
        Set(ByVal Value As NumberGenerator)
            SetPropertyValue("NumberGenerator", fNumberGenerator, Value)
        End Set
    End Property
    Dim fNumberGenerator As NumberGenerator

    ''' <summary>
    ''' The save is rejected while no WorkSheetType is chosen.
    ''' </summary>
    <RuleRequiredField("CustomersNGCollectionWorkSheetType-WorkSheetType", DefaultContexts.Save)> _
Public Property WorkSheetType() As WorkSheetType
        Get
            Return fWorkSheetType
        End Get
        Set(ByVal Value As WorkSheetType)
            SetPropertyValue("WorkSheetType", fWorkSheetType, Value)
        End Set
    End Property
    Dim fWorkSheetType As WorkSheetType

End Class
