' Persistent hint record pairing a View_ID string with a HintText, listed in the SQL Imports
' navigation group. Size(-1) stores HintText as an unlimited-length column, while View_ID keeps
' the default string size. Both setters raise change notifications through SetPropertyValue.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions()> _
<NavigationItem("SQL Imports")> _
Public Class Hints
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Private _View_ID As String
    Public Property View_ID() As String
        Get
            Return _View_ID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("View_ID", _View_ID, value)
        End Set
    End Property
    Private _HintText As String
    <Size(-1)> _
    Public Property HintText() As String
        Get
            Return _HintText
        End Get
        Set(ByVal value As String)
            SetPropertyValue("HintText", _HintText, value)
        End Set
    End Property


End Class
