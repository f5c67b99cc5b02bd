' Persistent lookup record with a short name and a description, listed under the RealEstateStocks
' navigation group. Both setters store through SetPropertyValue so the session tracks each edit.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions, NavigationItem("RealEstateStocks")> _
Public Class ImmovableStatus
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Dim _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            ' SetPropertyValue updates the field and raises XPO's change notification; assigning
            ' _ShortName directly would skip it.
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Dim _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

End Class
