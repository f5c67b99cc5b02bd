' Declares three file-attachment persistent classes. Each inherits its storage from
' FileAttachmentBase and points at one owner: OfferAskOut, OfferAnswerOut or OfferAnswerIn. Each
' owner reference uses an association name that must match the documents collection on that owner,
' so setting it adds the attachment to the collection. All three classes are kept out of
' navigation and the New action.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl


<DefaultClassOptions()> _
<NavigationItem(False), CreatableItem(False)> _
Public Class OfferAskOutDocuments
    Inherits FileAttachmentBase
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' XPO pairs this reference with the documents collection on OfferAskOut by this exact name, so
    ''' both sides must spell it identically.
    ''' </summary>
    <Association("OfferAskOut-OfferAskOutDocuments", GetType(OfferAskOut))> _
    Public Property OfferAskOut() As OfferAskOut
        Get
            Return _OfferAskOut
        End Get
        Set(ByVal value As OfferAskOut)
            SetPropertyValue("OfferAskOut", _OfferAskOut, value)
        End Set
    End Property
    Private _OfferAskOut As OfferAskOut
End Class

<DefaultClassOptions()> _
<NavigationItem(False), CreatableItem(False)> _
 Public Class OfferAnswerOutDocuments
    Inherits FileAttachmentBase
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Matches OfferAnswerOut.OfferAnswerOutDocuments, which hides these attachments from list and
    ''' lookup list views.
    ''' </summary>
    <Association("OfferAnswerOut-OfferAnswerOutDocuments", GetType(OfferAnswerOut))> _
     Public Property OfferAnswerOut() As OfferAnswerOut
        Get
            Return _OfferAnswerOut
        End Get
        Set(ByVal value As OfferAnswerOut)
            SetPropertyValue("OfferAnswerOut", _OfferAnswerOut, value)
        End Set
    End Property
    Private _OfferAnswerOut As OfferAnswerOut
End Class

<DefaultClassOptions()> _
<NavigationItem(False), CreatableItem(False)> _
   Public Class OfferAnswerInDocuments
    Inherits FileAttachmentBase
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Matches OfferAnswerIn.OfferAnswerInDocuments; assigning an owner puts the file into that
    ''' owner's collection.
    ''' </summary>
    <Association("OfferAnswerIn-OfferAnswerInDocuments", GetType(OfferAnswerIn))> _
     Public Property OfferAnswerIn() As OfferAnswerIn
        Get
            Return _OfferAnswerIn
        End Get
        Set(ByVal value As OfferAnswerIn)
            SetPropertyValue("OfferAnswerIn", _OfferAnswerIn, value)
        End Set
    End Property
    Private _OfferAnswerIn As OfferAnswerIn
End Class
