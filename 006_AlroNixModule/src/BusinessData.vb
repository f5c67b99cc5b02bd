' Persistent XPO classes that keep named blocks of XML text per user. An XmlUser points to a User
' and owns a collection of XmlStore rows, and each row holds one aspect name and its XML. The two
' classes are joined by the "XmlUser-Aspects" association, and that name must match on both ends.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System.Xml


Public Class XmlUser
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Property User As User
        Get
            Return GetPropertyValue(Of User)("User")
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("User", value)
        End Set
    End Property

    ''' <summary>
    ''' Aggregated makes each XmlStore part of its XmlUser, so deleting the owner also deletes its
    ''' stored aspects.
    ''' </summary>
    <Association("XmlUser-Aspects"), VisibleInListView(False), Aggregated()>
    Public ReadOnly Property Aspects As XPCollection(Of XmlStore)
        Get
            Return GetCollection(Of XmlStore)("Aspects")
        End Get
    End Property

End Class

' XML Business Data Storage Business Class
<NavigationItem(False), CreatableItem(False)>
Public Class XmlStore
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' This is the other end of the Aspects collection, so setting it adds the row to that owner's
    ''' collection.
    ''' </summary>
    <Association("XmlUser-Aspects")>
    Public Property User As XmlUser
        Get
            Return GetPropertyValue(Of XmlUser)("User")
        End Get
        Set(ByVal value As XmlUser)
            SetPropertyValue(Of XmlUser)("User", value)
        End Set
    End Property
    Public Property Aspect As String
        Get
            Return GetPropertyValue(Of String)("Aspect")
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Aspect", value)
        End Set
    End Property
    ''' <summary>
    ''' Size(-1) maps to an unlimited-length text column, so long XML is not cut off.
    ''' </summary>
    <Size(-1)>
    Public Property XmlData As String
        Get
            Return GetPropertyValue(Of String)("XmlData")
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("XmlData", value)
        End Set
    End Property

End Class
