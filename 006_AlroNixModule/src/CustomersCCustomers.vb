' Persistent link object that pairs two Customers records, one held in Customers and one in
' CustomersConnect. Both are plain references with no Association attribute, so the link is
' recorded only on this object's side.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
 Public Class CustomersCCustomers
     Inherits BaseObject

     Sub New(ByVal session As Session)
         MyBase.New(session)
     End Sub

     Public Overrides Sub AfterConstruction()
         MyBase.AfterConstruction()
     End Sub

     Dim _Customers As Customers
     Public Property Customers() As Customers
         Get
             Return _Customers
         End Get
         Set(ByVal Value As Customers)
             SetPropertyValue("Customers", _Customers, Value)
         End Set
     End Property

     ''' <summary>
     ''' This is a second reference to the same Customers type, and nothing here relates it to
     ''' Customers, so both may point to one record.
     ''' </summary>
     Dim _CustomersConnect As Customers
     Public Property CustomersConnect() As Customers
         Get
             Return _CustomersConnect
         End Get
         Set(ByVal Value As Customers)
             SetPropertyValue("CustomersConnect", _CustomersConnect, Value)
         End Set
     End Property
 End Class
