' Keeps a fixed-asset card as a persistent XPO object. It holds the asset's dates, HUF amounts,
' accounting and tax depreciation parameters, status flags, and a one-to-many collection of
' FixedAssetsCardPlanRows. OnSaving first stamps the creation time and user on a new card. It then
' checks for a card with no UniqueObjects, draws a code from the group's NumberGenerator keyed by
' the acquisition year, and attaches a new UniqueObjects named with that code. Class-level
' Appearance rules lock UniqueObjects, FixedAssetsGroup1 and CustomersFrom once they hold a value.
' They also hide the opening amount and date while IsNew is true.
Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Xpo.DB.Helpers
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors

''' <summary>
''' "isnull(X)=False" turns true as soon as X has a value, so each of these three editors becomes
''' read-only after its first choice. AmountHUFOpen and DateOpen stay hidden until IsNew is set to
''' False.
''' </summary>
<DefaultClassOptions(), _
NavigationItem(False), CreatableItem(False)> _
<Appearance("Hide info when IsNew=True", TargetItems:="AmountHUFOpen;DateOpen", Visibility:=ViewItemVisibility.Hide, AppearanceItemType:="ViewItem", Criteria:="IsNew=True")> _
<Appearance("Disable UniqueObjects if exists", TargetItems:="UniqueObjects", Enabled:=False, AppearanceItemType:="ViewItem", Criteria:="isnull(UniqueObjects)=False")> _
<Appearance("Disable FixedAssetsGroup1 if exists", TargetItems:="FixedAssetsGroup1", Enabled:=False, AppearanceItemType:="ViewItem", Criteria:="isnull(FixedAssetsGroup1)=False")> _
<Appearance("Disable CustomersFrom if exists", TargetItems:="CustomersFrom", Enabled:=False, AppearanceItemType:="ViewItem", Criteria:="isnull(CustomersFrom)=False")> _
Public Class FixedAssetsCard
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' The audit stamp runs before the code generation, so both happen in the same save of a new
    ''' card.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
            Me.UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
        ' This test does not check IsNewObject, so any save that finds UniqueObjects empty,
        ' whether on a new card or an existing one, generates a code.
        If UniqueObjects Is Nothing Then
            ' automata számazotatás a könyvelési azoonnal
            Dim i_UniqueCode As String

            ' FixedAssetsGroup1 must be set here; the Save-context required rule ensures this for
            ' commits that run validation. The year is passed as text: an acquisition date in May
            ' 2023 gives "2023", and an unset DateAcquisition (0001-01-01) gives "1".
            i_UniqueCode = Me.FixedAssetsGroup1.NumberGenerator.GetNewNumber(Me.FixedAssetsGroup1.NumberGenerator, Me.DateAcquisition.Year.ToString, "")
            ' An empty result creates nothing, and the card is saved without UniqueObjects. The
            ' next save tries again.
            If i_UniqueCode <> "" Then
                Dim newUniqueObject As UniqueObjects
                ' The new UniqueObjects is created in the card's own session, so the card can
                ' reference it.
                newUniqueObject = New UniqueObjects(Session)
                newUniqueObject.Name = i_UniqueCode
                Me.UniqueObjects = newUniqueObject
            End If
        End If
    End Sub

    Private _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' Together with the rules below, this means a card cannot be saved through validation without
    ''' a source, group, short name, description and both depreciation parameters.
    ''' </summary>
    <RuleRequiredField("FixedAssetsCard-CustomersFrom", DefaultContexts.Save)> _
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _FixedAssetsGroup1 As FixedAssetsGroup1
    <RuleRequiredField("FixedAssetsCard-FixedAssetsGroup1", DefaultContexts.Save)> _
    Public Property FixedAssetsGroup1() As FixedAssetsGroup1
        Get
            Return _FixedAssetsGroup1
        End Get
        Set(ByVal value As FixedAssetsGroup1)
            SetPropertyValue("FixedAssetsGroup1", _FixedAssetsGroup1, value)
        End Set
    End Property

    Private _ShortName As String
    <RuleRequiredField("FixedAssetsCard-ShortName", DefaultContexts.Save)> _
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _Description As String
    <Size(-1)> _
    <RuleRequiredField("FixedAssetsCard-Description", DefaultContexts.Save)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    Private _UniqueObjects As UniqueObjects
    ''' <summary>
    ''' NonCloneable leaves UniqueObjects empty on a cloned card, so the clone gets a freshly
    ''' generated code on its first save instead of sharing the original's code.
    ''' </summary>
    <NonCloneable()> _
    Public Property UniqueObjects() As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property

    Private _DateFabrication As Date
    Public Property DateFabrication() As Date
        Get
            Return _DateFabrication
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateFabrication", _DateFabrication, value)
        End Set
    End Property

    Private _DateAcquisition As Date
    Public Property DateAcquisition() As Date
        Get
            Return _DateAcquisition
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateAcquisition", _DateAcquisition, value)
        End Set
    End Property

    Private _DateActivation As Date
    Public Property DateActivation() As Date
        Get
            Return _DateActivation
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateActivation", _DateActivation, value)
        End Set
    End Property

    Private _DateTerminal As Date
    Public Property DateTerminal() As Date
        Get
            Return _DateTerminal
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateTerminal", _DateTerminal, value)
        End Set
    End Property

    Private _DateOpen As Date
    Public Property DateOpen() As Date
        Get
            Return _DateOpen
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateOpen", _DateOpen, value)
        End Set
    End Property

    Private _IsActivated As Boolean = False
    <NonCloneable()> _
    Public Property IsActivated() As Boolean
        Get
            Return _IsActivated
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsActivated", _IsActivated, value)
        End Set
    End Property

    Private _AmountHUFBrutto As Double
    Public Property AmountHUFBrutto() As Double
        Get
            Return _AmountHUFBrutto
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountHUFBrutto", _AmountHUFBrutto, value)
        End Set
    End Property

    Private _AmountHUFOpen As Double
    Public Property AmountHUFOpen() As Double
        Get
            Return _AmountHUFOpen
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountHUFOpen", _AmountHUFOpen, value)
        End Set
    End Property

    Private _AmountHUFDevelopmentReserve As Double
    Public Property AmountHUFDevelopmentReserve() As Double
        Get
            Return _AmountHUFDevelopmentReserve
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountHUFDevelopmentReserve", _AmountHUFDevelopmentReserve, value)
        End Set
    End Property


    ''' <summary>
    ''' A new card starts with IsNew True. ImmediatePostData posts a change at once, so the hide
    ''' rule for AmountHUFOpen and DateOpen is evaluated again as soon as the flag changes.
    ''' </summary>
    Private _IsNew As Boolean = True
    <NonCloneable()> _
    <ImmediatePostData()> _
    Public Property IsNew() As Boolean
        Get
            Return _IsNew
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsNew", _IsNew, value)
        End Set
    End Property

    Private _IsTerminal As Boolean = False
    <NonCloneable()> _
    Public Property IsTerminal() As Boolean
        Get
            Return _IsTerminal
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsTerminal", _IsTerminal, value)
        End Set
    End Property

    Private _FixedAssetsTerminalReason As eFixedAssetsTerminalReason
    Public Property FixedAssetsTerminalReason() As eFixedAssetsTerminalReason
        Get
            Return _FixedAssetsTerminalReason
        End Get
        Set(ByVal value As eFixedAssetsTerminalReason)
            SetPropertyValue("FixedAssetsTerminalReason", _FixedAssetsTerminalReason, value)
        End Set
    End Property

    ''' <summary>
    ''' The association name must match the one on FixedAssetsCardPlanRows.FixedAssetsCard.
    ''' GetCollection returns the rows whose FixedAssetsCard points at this card, and the collection
    ''' is hidden in list and lookup views.
    ''' </summary>
    <Association("FixedAssetsCard-FixedAssetsCardPlanRows", GetType(FixedAssetsCardPlanRows))> _
    <VisibleInListView(False), VisibleInLookupListView(False)> _
    Public ReadOnly Property FixedAssetsCardPlanRows() As XPCollection(Of FixedAssetsCardPlanRows)
        Get
            Return GetCollection(Of FixedAssetsCardPlanRows)("FixedAssetsCardPlanRows")
        End Get
    End Property

    Private _DCPAccounting As FixedAssetsDecrepationParameter
    ''' <summary>
    ''' One depreciation parameter is kept for accounting here and a separate one for tax in DCPTax;
    ''' both are required on save.
    ''' </summary>
    <RuleRequiredField("FixedAssetsCard-DCPAccounting", DefaultContexts.Save)> _
    Public Property DCPAccounting() As FixedAssetsDecrepationParameter
        Get
            Return _DCPAccounting
        End Get
        Set(ByVal value As FixedAssetsDecrepationParameter)
            SetPropertyValue("DCPAccounting", _DCPAccounting, value)
        End Set
    End Property

    Private _AmountHUFSalvage As Double
    Public Property AmountHUFSalvage() As Double
        Get
            Return _AmountHUFSalvage
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountHUFSalvage", _AmountHUFSalvage, value)
        End Set
    End Property


    Private _DCPTax As FixedAssetsDecrepationParameter
    <RuleRequiredField("FixedAssetsCard-DCPTax", DefaultContexts.Save)> _
    Public Property DCPTax() As FixedAssetsDecrepationParameter
        Get
            Return _DCPTax
        End Get
        Set(ByVal value As FixedAssetsDecrepationParameter)
            SetPropertyValue("DCPTax", _DCPTax, value)
        End Set
    End Property

    Private _IsEditable As Boolean = True
    ''' <summary>
    ''' IsEditable, like IsActivated and IsTerminal, only takes a default here and is never changed
    ''' by this class; NonCloneable makes a clone start again from these defaults.
    ''' </summary>
    <NonCloneable()> _
    Public Property IsEditable() As Boolean
        Get
            Return _IsEditable
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsEditable", _IsEditable, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    ''' <summary>
    ''' NonCloneable keeps the original creator stamp off clones; OnSaving writes a new stamp when a
    ''' clone is first saved.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    <NonCloneable()> _
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
End Class
