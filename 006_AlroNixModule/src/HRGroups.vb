' Persists a group with a short name and description, listed under the HRStocks navigation group,
' and exposes the HRPerson objects linked to it.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions>
<NavigationItem("HRStocks")>
Public Class HRGroups
    Inherits BaseObject
    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' The association name must match the one on the HRPerson side. GetCollection finds the
    ''' collection by the string "HRPerson", which must stay equal to this property's name.
    ''' </summary>
    <Association("HRPerson-HRGroups", GetType(HRPerson)), VisibleInListView(False)>
    Public ReadOnly Property HRPerson As XPCollection(Of HRPerson)
        Get
            Return GetCollection(Of HRPerson)("HRPerson")
        End Get
    End Property

    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set
            SetPropertyValue("ShortName", _ShortName, Value)
        End Set
    End Property
    Private _ShortName As String

    Public Property Description As String
        Get
            Return _Description
        End Get
        Set
            SetPropertyValue("Description", _Description, Value)
        End Set
    End Property
    Private _Description As String

End Class
