' Stores one line of an OfferAnswerOut: the owning answer, an Operations reference and free text.
' Unlike OfferAnswerInRows, it has no amount fields.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions()> _
<NavigationItem(False), CreatableItem(False)> _
Public Class OfferAnswerOutRows
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' The association name matches OfferAnswerOut.OfferAnswerOutRows; assigning a parent adds the
    ''' row to that parent's collection.
    ''' </summary>
    <Association("OfferAnswerOut-OfferAnswerOutRows", GetType(OfferAnswerOut))> _
    Public Property OfferAnswerOut() As OfferAnswerOut
        Get
            Return _OfferAnswerOut
        End Get
        Set(ByVal value As OfferAnswerOut)
            SetPropertyValue("OfferAnswerOut", _OfferAnswerOut, value)
        End Set
    End Property
    Private _OfferAnswerOut As OfferAnswerOut

    ''' <summary>
    ''' Plain reference without an association, so Operations keeps no collection of these rows.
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
    ''' Size(-1) gives an unlimited text column; without it XPO would cap the string at 100
    ''' characters.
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
