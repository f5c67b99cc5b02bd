' Stores one line of an OfferAnswerIn: the owning answer, an Operations reference, two amounts and
' free text. Rows join the parent's OfferAnswerInRows collection through the association on the
' OfferAnswerIn property.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions()> _
<NavigationItem(False), CreatableItem(False)> _
Public Class OfferAnswerInRows
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' This is the many-to-one end of the association; setting it moves the row into the new
    ''' parent's collection and out of the old one's.
    ''' </summary>
    <Association("OfferAnswerIn-OfferAnswerInRows", GetType(OfferAnswerIn))> _
     Public Property OfferAnswerIn() As OfferAnswerIn
        Get
            Return _OfferAnswerIn
        End Get
        Set(ByVal value As OfferAnswerIn)
            SetPropertyValue("OfferAnswerIn", _OfferAnswerIn, value)
        End Set
    End Property
    Private _OfferAnswerIn As OfferAnswerIn

    Public Property Operations() As Operations
        Get
            Return _Operations
        End Get
        Set(ByVal value As Operations)
            SetPropertyValue("Operations", _Operations, value)
        End Set
    End Property
    Private _Operations As Operations

    Public Property AmountHUF() As Double
        Get
            Return _AmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountHUF", _AmountHUF, value)
        End Set
    End Property
    ''' <summary>
    ''' Both amounts start at 0 and are stored independently; nothing in this class converts one
    ''' into the other.
    ''' </summary>
    Private _AmountHUF As Double = 0

    Public Property AmountDEV() As Double
        Get
            Return _AmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountDEV", _AmountDEV, value)
        End Set
    End Property
    Private _AmountDEV As Double = 0

    ''' <summary>
    ''' Size(-1) maps the text to an unlimited-length column instead of XPO's default of 100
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
