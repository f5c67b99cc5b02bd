' Persisted shipment option lookup under FinancialStock, holding a short name and a description
' plus _GB variants of both. It has no logic beyond storing these four strings with change
' tracking.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl


<DefaultClassOptions> _
<NavigationItem("FinancialStock")> _
Public Class ShipmentOption
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Size(-1) makes this field and Description_GB unlimited-length text columns. The two short
    ''' names keep XPO's default string size, so long text belongs in the description fields.
    ''' </summary>
    <Size(-1)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    Private _ShortName_GB As String
    Public Property ShortName_GB() As String
        Get
            Return _ShortName_GB
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName_GB", _ShortName_GB, value)
        End Set
    End Property

    Private _Description_GB As String
    <Size(-1)> _
    Public Property Description_GB() As String
        Get
            Return _Description_GB
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description_GB", _Description_GB, value)
        End Set
    End Property
End Class
