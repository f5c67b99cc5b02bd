' Persistent record that ties one customer to one operation and stores six whole-number values for
' that pair: Price, Speed, Quality and three generic Other fields. Users cannot create it from the
' New menu or reach it from navigation. The class has no logic of its own. Every setter uses
' SetPropertyValue, so changes are tracked and saved with the session.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base

<DefaultClassOptions()> _
<CreatableItem(False)> _
<NavigationItem(False)> _
Public Class CustomersQualification
    Inherits DevExpress.Persistent.BaseImpl.BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Plain reference with no Association attribute, so this side declares no back-collection on
    ''' Customers.
    ''' </summary>
    Private _Customers As Customers
    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    Private _Operations As Operations
    Public Property Operations As Operations
        Get
            Return _Operations
        End Get
        Set(value As Operations)
            SetPropertyValue(Of Operations)("Operations", _Operations, value)
        End Set
    End Property

    ''' <summary>
    ''' The six Int64 values default to 0 and have no range check here, so a stored 0 looks the same
    ''' as a value that was never entered.
    ''' </summary>
    Private _Price As Int64
    Public Property Price As Int64
        Get
            Return _Price
        End Get
        Set(value As Int64)
            SetPropertyValue(Of Int64)("Price", _Price, value)
        End Set
    End Property

    Private _Speed As Int64
    Public Property Speed As Int64
        Get
            Return _Speed
        End Get
        Set(value As Int64)
            SetPropertyValue(Of Int64)("Speed", _Speed, value)
        End Set
    End Property

    Private _Quality As Int64
    Public Property Quality As Int64
        Get
            Return _Quality
        End Get
        Set(value As Int64)
            SetPropertyValue(Of Int64)("Quality", _Quality, value)
        End Set
    End Property

    Private _Other1 As Int64
    Public Property Other1 As Int64
        Get
            Return _Other1
        End Get
        Set(value As Int64)
            SetPropertyValue(Of Int64)("Other1", _Other1, value)
        End Set
    End Property

    Private _Other2 As Int64
    Public Property Other2 As Int64
        Get
            Return _Other2
        End Get
        Set(value As Int64)
            SetPropertyValue(Of Int64)("Other2", _Other2, value)
        End Set
    End Property

    Private _Other3 As Int64
    Public Property Other3 As Int64
        Get
            Return _Other3
        End Get
        Set(value As Int64)
            SetPropertyValue(Of Int64)("Other3", _Other3, value)
        End Set
    End Property
End Class
