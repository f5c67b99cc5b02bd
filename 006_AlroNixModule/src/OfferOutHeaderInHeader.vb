' Persistent XPO link object recording one pairing of an OfferInHeader with an OfferOutHeader. No
' NonPersistent attribute is applied, so each instance is stored by its session like other
' BaseObject types.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Xpo
<DefaultClassOptions, CreatableItem(False), NavigationItem(False)> _
Public Class OfferOutHeaderInHeader
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Both references are set through SetPropertyValue, so XPO tracks each change and saves it
    ''' with the session.
    ''' </summary>
    Private _OfferInHeader As OfferInHeader
    Public Property OfferInHeader() As OfferInHeader
        Get
            Return _OfferInHeader
        End Get
        Set(ByVal value As OfferInHeader)
            SetPropertyValue("OfferInHeader", _OfferInHeader, value)
        End Set
    End Property

    Private _OfferOutHeader As OfferOutHeader
    Public Property OfferOutHeader() As OfferOutHeader
        Get
            Return _OfferOutHeader
        End Get
        Set(ByVal value As OfferOutHeader)
            SetPropertyValue("OfferOutHeader", _OfferOutHeader, value)
        End Set
    End Property
End Class
