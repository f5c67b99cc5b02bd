' Holds, without storing, the state picked in a pop-up for an outgoing offer, plus a lost reason
' and its description, using the offer-out enums. The reason is shown only while OfferOutState is
' 2, and the description only while OfferLOSTReason is 7. Both enum properties post immediately,
' so the rules re-run on each change.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors

<DefaultClassOptions(), NonPersistent, NavigationItem(False), CreatableItem(False)>
<Appearance("Hide OfferLOSTReason if OfferOutState<>2", AppearanceItemType.ViewItem, "OfferOutState<>2", Visibility:=ViewItemVisibility.Hide, TargetItems:="OfferLOSTReason")>
<Appearance("Hide OfferLOSTReasonDescription if OfferLOSTReason<>7 OfferOut", AppearanceItemType.ViewItem, "OfferLOSTReason<>7", Visibility:=ViewItemVisibility.Hide, TargetItems:="OfferLOSTReasonDescription")>
Public Class OfferOut_ChangeState_PopUp
    Inherits BaseObject

#Region "Constructor"
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub
#End Region

#Region "Fields"
    ''' <summary>
    ''' Until set, the enum fields hold their zero member and the description holds Nothing.
    ''' </summary>
    Dim _OfferOutState As eOfferOutState
    Dim _OfferLOSTReason As eOfferOutLOSTReason
    Dim _OfferLOSTReasonDescription As String
#End Region

#Region "Properties"
    <ImmediatePostData()>
    Public Property OfferOutState As eOfferOutState
        Get
            Return _OfferOutState
        End Get
        Set(value As eOfferOutState)
            ' SetPropertyValue stores the value and raises the change notification that
            ' ImmediatePostData and the appearance rules react to.
            SetPropertyValue("OfferOutState", _OfferOutState, value)
        End Set
    End Property

    <ImmediatePostData()>
    Public Property OfferLOSTReason As eOfferOutLOSTReason
        Get
            Return _OfferLOSTReason
        End Get
        Set(value As eOfferOutLOSTReason)
            SetPropertyValue("OfferLOSTReason", _OfferLOSTReason, value)
        End Set
    End Property

    Public Property OfferLOSTReasonDescription As String
        Get
            Return _OfferLOSTReasonDescription
        End Get
        Set(value As String)
            SetPropertyValue("OfferLOSTReasonDescription", _OfferLOSTReasonDescription, value)
        End Set
    End Property

#End Region

End Class
