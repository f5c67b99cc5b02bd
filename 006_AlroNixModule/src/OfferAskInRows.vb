' Stores one line of an OfferAskIn: the owning request, an Operations reference and
' unlimited-length free text. The association joins each row to the parent's OfferAskInRows
' collection.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions()> _
<NavigationItem(False), CreatableItem(False)> _
Public Class OfferAskInRows
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' This is the many-to-one end of OfferAskIn-OfferAskInRows; changing it moves the row between
    ''' parent collections.
    ''' </summary>
    <Association("OfferAskIn-OfferAskInRows", GetType(OfferAskIn))> _
    Public Property OfferAskIn() As OfferAskIn
        Get
            Return _OfferAskIn
        End Get
        Set(ByVal value As OfferAskIn)
            SetPropertyValue("OfferAskIn", _OfferAskIn, value)
        End Set
    End Property
    Private _OfferAskIn As OfferAskIn

    ''' <summary>
    ''' No association is declared, so Operations keeps no list of these rows.
    ''' </summary>
    Public Property Operations() As Operations
        Get
            Return _Operations
        End Get
        Set(ByVal value As Operations)
            SetPropertyValue("Operations", _Operations, value)
        End Set
    End Property
    Private _Operations As Operations

    ''' <summary>
    ''' Size(-1) replaces XPO's 100-character default with a column of unlimited length.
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
    Private _Description As String

End Class
