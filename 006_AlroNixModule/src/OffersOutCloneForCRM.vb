' Holds, without storing, the inputs for cloning an outgoing offer against a CRM opportunity: the
' chosen CRM_Opportunities and the OfferOutHeader. The header is hidden in every view by a rule
' whose criterion 1=1 is always true, so the user never edits it on the form. Only the opportunity
' is shown.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors

<DefaultClassOptions(), NonPersistent, NavigationItem(False), CreatableItem(False), Appearance("Hide OfferOutHeader", AppearanceItemType.ViewItem, "1=1", Visibility:=ViewItemVisibility.Hide, TargetItems:="OfferOutHeader")>
Public Class OffersOutCloneForCRM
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
    Dim _OfferOutHeader As OfferOutHeader
    Dim _CRM_Opportunities As CRM_Opportunities
#End Region

#Region "Properties"
    ''' <summary>
    ''' Validation in the Save context reports an error while this is Nothing.
    ''' </summary>
    <RuleRequiredField("OffersOutCloneForCRM-CRM_Opportunities", DefaultContexts.Save)>
    Public Property CRM_Opportunities As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set(value As CRM_Opportunities)
            SetPropertyValue("CRM_Opportunities", _CRM_Opportunities, value)
        End Set
    End Property

    ''' <summary>
    ''' The header stays hidden but still raises change notification through SetPropertyValue, like
    ''' the visible property.
    ''' </summary>
    Public Property OfferOutHeader As OfferOutHeader
        Get
            Return _OfferOutHeader
        End Get
        Set(value As OfferOutHeader)
            SetPropertyValue("OfferOutHeader", _OfferOutHeader, value)
        End Set
    End Property

#End Region

End Class
