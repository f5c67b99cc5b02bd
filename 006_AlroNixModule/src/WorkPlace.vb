' Persistent XPO record, keyed by the Oid that BaseObject supplies, that pairs a short name with a
' customer, a CustomersFrom reference and an operational log type. Each setter goes through
' SetPropertyValue, so a change is tracked for the next commit.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A work place (site) of a customer.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("Customers")>
Public Class WorkPlace
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub


    ''' <summary>
    ''' ShortName has no Size attribute, so XPO stores it in a string column of the default 100
    ''' characters.
    ''' </summary>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property
    Private _ShortName As String


    ''' <summary>
    ''' Customers and CustomersFrom are one-way references with no Association attribute, so neither
    ''' record gets a list of work places, and nothing here checks that the two agree.
    ''' </summary>
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property
    Private _Customers As Customers


    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _CustomersFrom As CustomersFrom


    ''' <summary>
    ''' A new work place keeps the zero member of the enum until this is set.
    ''' </summary>
    Public Property OperationalLogType() As eOperationalLogType
        Get
            Return _OperationalLogType
        End Get
        Set(ByVal value As eOperationalLogType)
            SetPropertyValue(Of eOperationalLogType)("OperationalLogType", _OperationalLogType, value)
        End Set
    End Property
    Private _OperationalLogType As eOperationalLogType
End Class
