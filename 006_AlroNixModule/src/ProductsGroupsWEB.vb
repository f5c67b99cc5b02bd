' Describes a product group as shown on the web: a main group name, a group name and a long
' description. Each value is saved through SetPropertyValue, so XPO tracks the change and raises
' notifications.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Utils

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
    Public Class ProductsGroupsWEB
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ' Persistent properties...
    Private _WEBMainGroupName As String

    ''' <summary>
    ''' Widens the main group name column to 255 characters. WebGroupName below has no Size
    ''' attribute and keeps XPO's default string length of 100.
    ''' </summary>
    <Size(255)>
    Public Property WEBMainGroupName() As String
        Get
            Return _WEBMainGroupName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("WEBMainGroupName", _WEBMainGroupName, value)
        End Set
    End Property
    Private _WebGroupName As String
    Public Property WebGroupName() As String
        Get
            Return _WebGroupName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("WebGroupName", _WebGroupName, value)
        End Set
    End Property
    Private _WEBDescription As String
    ''' <summary>
    ''' Unlimited maps the description to a large text column, so long descriptions are not cut to a
    ''' fixed length.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property WEBDescription() As String
        Get
            Return _WEBDescription
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("WEBDescription", _WEBDescription, value)
        End Set
    End Property
End Class
