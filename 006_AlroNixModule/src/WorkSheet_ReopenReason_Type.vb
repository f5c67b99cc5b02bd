' Lookup list of reopen reason categories, holding a short name and a long description for each.
' Unlike the records that point to it, it appears under the BusinessStocks navigation group and
' can be created directly by users.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC

<NavigationItem("BusinessStocks")>
<DefaultClassOptions>
Public Class WorkSheet_ReopenReason_Type
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Stored with the default string length, unlike Description.
    ''' </summary>
    Private _ShortName As String
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)(NameOf(ShortName), _ShortName, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Size -1 makes this an unlimited-length column, so long explanations are not cut off.
    ''' </summary>
    <Size(-1)>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue(Of String)(NameOf(Description), _Description, value)
        End Set
    End Property

End Class
