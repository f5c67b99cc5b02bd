' Persistent XPO object holding a single short name; it appears under the RealEstateStocks
' navigation group and is displayed by that name through its DefaultProperty.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering

<DefaultClassOptions()> _
<NavigationItem("RealEstateStocks")> _
<DefaultProperty("Shortname")> _
Public Class CRMEstate_FirstMeet
    Inherits BaseObject

    Private _ShortName As String

    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    Public Property Shortname As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            ' The name "Shortname" passed here must match the property and the DefaultProperty
            ' text, or change notification and display break.
            SetPropertyValue(Of String)("Shortname", _ShortName, value)
        End Set
    End Property


End Class
