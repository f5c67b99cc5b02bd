' Stores a file attached to an OfferAskIn. File storage comes from FileAttachmentBase, and the
' link is made through the OfferAskIn-OfferAskInDocuments association.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions()> _
<NavigationItem(False), CreatableItem(False)> _
Public Class OfferAskInDocuments
    Inherits FileAttachmentBase
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Setting this property adds the attachment to the parent's OfferAskInDocuments collection.
    ''' </summary>
    <Association("OfferAskIn-OfferAskInDocuments", GetType(OfferAskIn))> _
Public Property OfferAskIn() As OfferAskIn
        Get
            Return _OfferAskIn
        End Get
        Set(ByVal value As OfferAskIn)
            SetPropertyValue("OfferAskIn", _OfferAskIn, value)
        End Set
    End Property
    Private _OfferAskIn As OfferAskIn

End Class
