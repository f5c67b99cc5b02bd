' Persistent row of an outgoing request that names one operation and holds a free-text
' description. The OfferAskOut property is the single end of the association whose collection end
' is OfferAskOut.OfferAskOutRows, so setting it places the row in that request's collection. The
' controller creates one row for each selected customer qualification and does not fill
' Description.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class OfferAskOutRows
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    ' Constructors and Methods
    '------------------------------------------------------------------------------------------
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ' Fields...
    '------------------------------------------------------------------------------------------

    Private _OfferAskOut As OfferAskOut
    ''' <summary>
    ''' The association name must match the one on OfferAskOut.OfferAskOutRows for XPO to pair the
    ''' two ends.
    ''' </summary>
    <Association("OfferAskOut-OfferAskOutRows", GetType(OfferAskOut))> _
    Public Property OfferAskOut() As OfferAskOut
        Get
            Return _OfferAskOut
        End Get
        Set(ByVal value As OfferAskOut)
            SetPropertyValue(Of OfferAskOut)("OfferAskOut", _OfferAskOut, value)
        End Set
    End Property

    Private _Operations As Operations
    Public Property Operations() As Operations
        Get
            Return _Operations
        End Get
        Set(ByVal value As Operations)
            SetPropertyValue(Of Operations)("Operations", _Operations, value)
        End Set
    End Property
   
    Private _Description As String
    ''' <summary>
    ''' The Unlimited size maps the description to a text column with no length limit rather than
    ''' the default string length.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

End Class
