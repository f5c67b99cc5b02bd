' Persistent customs tariff record with a number, a description and the NAVCode and NAVDescription
' strings, listed in the GeneralStock navigation group. DefaultProperty makes CustomsTariffNumber
' the value shown for a tariff in captions and lookups. GeneralStocks_VC switches off New and
' Clone in this type's lookup list, so tariffs are only picked there.
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions()> _
<NavigationItem("GeneralStock")> _
<DefaultProperty("CustomsTariffNumber")> _
Public Class CustomsTariffs 
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _CustomsTariffNumber As String
    Public Property CustomsTariffNumber() As String
        Get
            Return _CustomsTariffNumber
        End Get
        Set(ByVal value As String)
            ' SetPropertyValue assigns the field and raises the change notification only when the
            ' value differs, which is what marks the tariff modified for the next commit.
            SetPropertyValue("CustomsTariffNumber", _CustomsTariffNumber, value)
        End Set
    End Property

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    Private _NAVCode As String
    Public Property NAVCode() As String
        Get
            Return _NAVCode
        End Get
        Set(ByVal value As String)
            SetPropertyValue("NAVCode", _NAVCode, value)
        End Set
    End Property

    Private _NAVDescription As String
    Public Property NAVDescription() As String
        Get
            Return _NAVDescription
        End Get
        Set(ByVal value As String)
            SetPropertyValue("NAVDescription", _NAVDescription, value)
        End Set
    End Property
End Class
