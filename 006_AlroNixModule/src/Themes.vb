' Persistent record pairing a short theme name with an unlimited-length description. It is not
' offered in the New menu or the navigation tree, and it has no logic beyond change-tracked
' setters.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System.Reflection


<DefaultClassOptions()> _
<CreatableItem(False)> _
<NavigationItem(False)> _
Public Class Themes
    Inherits DevExpress.Persistent.BaseImpl.BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

#Region "Properties"
    Private _ShortName As String
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Size(-1) maps Description to an unlimited-length column, while ShortName keeps XPO's default
    ''' string length.
    ''' </summary>
    <Size(-1)>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property
#End Region


End Class
