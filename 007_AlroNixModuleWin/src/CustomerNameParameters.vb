Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Hidden from navigation and the New menu. Daltenia lists these rows, but only those whose
''' PHImportType value is 1.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
Public Class CustomerNameParameters
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    ''' <summary>
    ''' Setting a value other than 1 removes the row from the Daltenia list.
    ''' </summary>
    Private _PHImportType As ePHImportType
    Public Property PHImportType As ePHImportType
        Get
            Return _PHImportType
        End Get
        Set(ByVal value As ePHImportType)
            SetPropertyValue("PHImportType", _PHImportType, value)
        End Set
    End Property

    Private _CustomerNumber As String
    Public Property CustomerNumber As String
        Get
            Return _CustomerNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("CustomerNumber", _CustomerNumber, value)
        End Set
    End Property

    Private _CustomerText As String
    Public Property CustomerText As String
        Get
            Return _CustomerText
        End Get
        Set(ByVal value As String)
            SetPropertyValue("CustomerText", _CustomerText, value)
        End Set
    End Property

    ''' <summary>
    ''' No rule requires this reference, so a row may be saved without a customer.
    ''' </summary>
    Private _Customers As Customers
    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property

End Class
