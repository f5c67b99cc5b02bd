' Non-persistent parameter object for moving registry tasks to a next step with a GL account. It
' holds the cost dimensions to apply, a reinvoice switch and the chosen tasks. The appearance rule
' hides ReInvoice_Customers while IsReinvoice is False, which the constructor sets as the starting
' state.
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System
Imports System.Collections
Imports System.ComponentModel
<CreatableItem(False)>
<NavigationItem(False)>
<NonPersistent>
<DefaultClassOptions>
<Appearance("Hide ReInvoice_Customers if IsReinvoice is false", AppearanceItemType.ViewItem, "IsReinvoice=False", TargetItems:="ReInvoice_Customers", Visibility:=ViewItemVisibility.Hide)>
Public Class RegistryTaskGoToNewtStepWithGLAccount
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        IsReinvoice = False
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here (https://documentation.devexpress.com/eXpressAppFramework/CustomDocument2834).
    End Sub
    <Browsable(False)>
    Public Property CustomersFrom As CustomersFrom

    Public Property Controlling As Controlling

    Public Property UniqueObjects As UniqueObjects

    Public Property JobNumberObjects As JobNumberObjects

    Public Property CostHolder As CostHolder

    Public Property CostPlace As CostPlace


    ''' <summary>
    ''' Immediate posting lets the hide rule react as soon as the value is toggled in the view.
    ''' </summary>
    <ImmediatePostData>
    Public Property IsReinvoice As Boolean


    ''' <summary>
    ''' Hidden from every view; carries the selected tasks as an untyped list for code to read.
    ''' </summary>
    <VisibleInDetailView(False)>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property SelectedTasks As ArrayList


End Class
