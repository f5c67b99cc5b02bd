' Holds, without storing, the state picked in a pop-up for an incoming offer, plus a lost reason
' and its free-text description. Two appearance rules drive the form: the reason is shown only
' while OfferInState is 2, and the description only while OfferLOSTReason is 7. Both enum
' properties post immediately, so each choice re-evaluates the rules before the user leaves the
' field.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors

<DefaultClassOptions(), NonPersistent, NavigationItem(False), CreatableItem(False)>
<Appearance("Hide OfferLOSTReason if OfferInState<>2", AppearanceItemType.ViewItem, "OfferInState<>2", Visibility:=ViewItemVisibility.Hide, TargetItems:="OfferLOSTReason")>
<Appearance("Hide OfferLOSTReasonDescription if OfferLOSTReason<>7", AppearanceItemType.ViewItem, "OfferLOSTReason<>7", Visibility:=ViewItemVisibility.Hide, TargetItems:="OfferLOSTReasonDescription")>
Public Class OfferIn_ChangeState_PopUp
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
    ''' Until set, each enum field holds its zero member and the string holds Nothing.
    ''' </summary>
    Dim _OfferInState As eOfferInState
    Dim _OfferLOSTReasonDescription As String
    Dim _OfferLOSTReason As eOfferInLOSTReason
#End Region

#Region "Properties"

    <ImmediatePostData()>
    Public Property OfferInState As eOfferInState
        Get
            Return _OfferInState
        End Get
        Set(value As eOfferInState)
            SetPropertyValue("OfferInState", _OfferInState, value)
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

    <ImmediatePostData()>
    Public Property OfferLOSTReason As eOfferInLOSTReason
        Get
            Return _OfferLOSTReason
        End Get
        Set(value As eOfferInLOSTReason)
            SetPropertyValue("OfferLOSTReason", _OfferLOSTReason, value)
        End Set
    End Property



#End Region

End Class
