' Three popup objects that only ever exist in memory collect input for fixed-asset operations:
' terminating an asset, reactivating it, and moving it in or out of use. Each one inherits
' BaseObject and is built in an XPO Session, but the NonPersistent attribute keeps it out of the
' database. The using popup reacts to its own fields. Changing FixedAssetsUsingType posts back at
' once, so its appearance rules show only the matching holder field. Its required-field rules
' demand that holder only when the move is outgoing.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions(), NonPersistent(), NavigationItem(False), CreatableItem(False)>
Public Class FixedAssetsTerminatePopup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' The reason is set in the constructor rather than in AfterConstruction, so every instance
        ' starts at eNone before any other initialisation runs.
        FixedAssetsTerminalReason = eFixedAssetsTerminalReason.eNone
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Public Property DateExecution As DateTime

    Public Property FixedAssetsTerminalReason As eFixedAssetsTerminalReason

    ''' <summary>
    ''' Size(-1) removes the length limit, so XAF edits this text as an unbounded memo rather than a
    ''' fixed-width string.
    ''' </summary>
    <Size(-1)>
    Public Property Description As String

End Class

<DefaultClassOptions(), NonPersistent(), NavigationItem(False), CreatableItem(False)>
Public Class FixedAssetsReactivationPopup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Public Property DateExecution As DateTime

    Public Property AmountHUFBrutto As Double
    Public Property AmountHUFDevelopmentReserve As Double

    <Size(-1)>
    Public Property Description As String
End Class

''' <summary>
''' Each of the first three appearance rules hides the two holder fields that do not match
''' FixedAssetsUsingType, leaving one visible; for example eCustomers hides HRPerson and CostHolder.
''' An incoming move (eIn) hides all three holders and the type selector as well.
''' </summary>
<DefaultClassOptions(), NonPersistent(), NavigationItem(False), CreatableItem(False)>
<Appearance("FixedAssetsUsingPopup - Hide HRPerson", AppearanceItemType:="ViewItem", Criteria:="FixedAssetsUsingType in ('eCustomers','eCostHolder')", TargetItems:="HRPerson", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("FixedAssetsUsingPopup - Hide Customers", AppearanceItemType:="ViewItem", Criteria:="FixedAssetsUsingType in ('eHRPerson','eCostHolder')", TargetItems:="Customers", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("FixedAssetsUsingPopup - Hide CostHolder", AppearanceItemType:="ViewItem", Criteria:="FixedAssetsUsingType in ('eCustomers','eHRPerson')", TargetItems:="CostHolder", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("FixedAssetsUsingPopup - Hide when eIn", AppearanceItemType:="ViewItem", Criteria:="FixedAssetsUsingMoveType='eIn'", TargetItems:="CostHolder;Customers;HRPerson;FixedAssetsUsingType", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
Public Class FixedAssetsUsingPopup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' The execution date defaults to the time returned by GeneralFunction.GetSQLTime for this
        ' session, not to the local clock.
        DateExecution = GeneralFunction.GetSQLTime(Session)
    End Sub

    ''' <summary>
    ''' ImmediatePostData sends every change straight back, so the appearance rules above are
    ''' re-evaluated while the dialog is still open.
    ''' </summary>
    <ImmediatePostData()>
    Public Property FixedAssetsUsingType As eFixedAssetsUsingType
    ''' <summary>
    ''' This rule belongs to the DialogOk_Contexts context. The three holder rules below use the
    ''' FixedAssetsUsingPopup context instead, so they are checked only when that context is
    ''' validated.
    ''' </summary>
    <RuleRequiredField("FixedAssetsUsingPopup", "DialogOk_Contexts")>
    Public Property FixedAssetsUsingParameters As FixedAssetsUsingParameters
    ''' <summary>
    ''' HRPerson is required only for an outgoing move of type eHRPerson. Customers and CostHolder
    ''' follow the same pattern, each tied to its own type value.
    ''' </summary>
    <RuleRequiredField("FixedAssetsUsingPopup-HRPerson", "FixedAssetsUsingPopup", TargetCriteria:="FixedAssetsUsingType='eHRPerson' and FixedAssetsUsingMoveType='eOut'")>
    Public Property HRPerson As HRPerson
    <RuleRequiredField("FixedAssetsUsingPopup-Customers", "FixedAssetsUsingPopup", TargetCriteria:="FixedAssetsUsingType='eCustomers' and FixedAssetsUsingMoveType='eOut'")>
    Public Property Customers As Customers
    <RuleRequiredField("FixedAssetsUsingPopup-CostHolder", "FixedAssetsUsingPopup", TargetCriteria:="FixedAssetsUsingType='eCostHolder' and FixedAssetsUsingMoveType='eOut'")>
    Public Property CostHolder As CostHolder
    Public Property DateExecution As DateTime
    ''' <summary>
    ''' This field is hidden from the UI, so only code can set its value. It drives both the eIn
    ''' appearance rule and the eOut conditions in the required-field rules.
    ''' </summary>
    <Browsable(False)>
    Public Property FixedAssetsUsingMoveType As eFixedAssetsUsingMoveType
End Class
