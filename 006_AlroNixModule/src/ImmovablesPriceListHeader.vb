' Persistent header of a price list whose rows come in four kinds, each held in its own
' association collection that fills when a row's ImmovablesPriceListHeader is set. A new header
' gets a DueDate 30 days after the time GeneralFunction.GetSQLTime returns, and its first save
' stamps DateCreated and the current security user as UserCreated. Those two audit fields are
' read-only in views and are not carried over when an object is cloned.
Option Strict On
Option Explicit On
Option Infer Off
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports System.Drawing
Imports DevExpress.Xpo.Metadata
Imports DevExpress.Persistent.Validation
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System
Imports DevExpress.Persistent.Base.General
''' <summary>
''' The criterion 1=1 holds for every object, so both rules disable the UserCreated and DateCreated
''' editors at all times, and only OnSaving fills them.
''' </summary>
<DefaultClassOptions, NavigationItem("RealEstateStocks"), _
 Appearance("Disable UserCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False), _
   Appearance("Disable DateCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="DateCreated", Enabled:=False)>
    Public Class ImmovablesPriceListHeader
        Inherits BaseObject

        Public Sub New(ByVal session As Session)
            MyBase.New(session)
            ' This constructor is used when an object is loaded from a persistent storage.
            ' Do not place any code here or place it only when the IsLoading property is false:
            ' If Not IsLoading Then
            ' End If
        End Sub
        ''' <summary>
        ''' XPO calls AfterConstruction only for objects newly created in code or the UI, never for
        ''' ones loaded from storage, so the DueDate default is not reapplied to existing headers.
        ''' </summary>
        Public Overrides Sub AfterConstruction()
            MyBase.AfterConstruction()
            ' Place here your initialization code.
            If DueDate = CDate("#12:00:00 AM#") Then
                DueDate = GeneralFunction.GetSQLTime(Session)
                DueDate = DueDate.AddDays(30)
            End If

        End Sub

        Protected Overrides Sub OnSaving()
            MyBase.OnSaving()
            ' Session.IsNewObject is true only until the object's first commit, so the creation
            ' time and user are written once and later saves leave them unchanged.
            If Session.IsNewObject(Me) Then
                DateCreated = GeneralFunction.GetSQLTime(Session)
                ' The current user is fetched by key in this object's own Session, because an XPO
                ' reference property may only hold an object from the same Session.
                UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
            End If
        End Sub
        Private _ImmovablesGroups As ImmovablesGroups
        ''' <summary>
        ''' ImmediatePostData pushes each editor change to the object at once, so the setter and its
        ''' change notification run without waiting for the editor to lose focus.
        ''' </summary>
        <ImmediatePostData()>
        Public Property ImmovablesGroups() As ImmovablesGroups
            Get
                Return _ImmovablesGroups
            End Get
            Set(ByVal value As ImmovablesGroups)
                SetPropertyValue(Of ImmovablesGroups)("ImmovablesGroups", _ImmovablesGroups, value)
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                End If
            End Set
        End Property
        Private _UserCreated As DevExpress.Persistent.BaseImpl.User
        ''' <summary>
        ''' NonCloneable leaves UserCreated out of a clone, so the copy gets its own creator when
        ''' OnSaving runs on its first save.
        ''' </summary>
        <NonCloneable()>
        Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
            Get
                Return _UserCreated
            End Get
            Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
                SetPropertyValue(Of DevExpress.Persistent.BaseImpl.User)("UserCreated", _UserCreated, value)
            End Set
        End Property

        Private _DateCreated As DateTime
        <NonCloneable()>
        Public Property DateCreated() As DateTime
            Get
                Return _DateCreated
            End Get
            Set(ByVal value As DateTime)
                SetPropertyValue("DateCreated", _DateCreated, value)
            End Set
        End Property

        Private _DueDate As Date
        Public Property DueDate() As Date
            Get
                Return _DueDate
            End Get
            Set(ByVal value As Date)
                SetPropertyValue("DueDate", _DueDate, value)
            End Set
        End Property

        Private _DocumentBody As String
        ''' <summary>
        ''' Size(-1) maps DocumentBody to an unlimited-length text column instead of XPO's default
        ''' string length.
        ''' </summary>
        <Size(-1)>
        Public Property DocumentBody() As String
            Get
                Return _DocumentBody
            End Get
            Set(ByVal value As String)
                SetPropertyValue(Of String)("DocumentBody", _DocumentBody, value)
            End Set
        End Property

        Private _IsActive As Boolean
        Public Property IsActive() As Boolean
            Get
                Return _IsActive
            End Get
            Set(ByVal value As Boolean)
                SetPropertyValue(Of Boolean)("IsActive", _IsActive, value)
            End Set
        End Property

        Private _ShortName As String
        Public Property ShortName() As String
            Get
                Return _ShortName
            End Get
            Set(ByVal value As String)
                SetPropertyValue(Of String)("ShortName", _ShortName, value)
            End Set
        End Property
        Private _Description As String
        <Size(-1)>
        Public Property Desctiption() As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                ' The name passed to SetPropertyValue must stay equal to the property name
                ' Desctiption, not the field name, for change notifications to reach bound
                ' editors.
                SetPropertyValue(Of String)("Desctiption", _Description, value)
            End Set
        End Property
        ''' <summary>
        ''' Each row kind has its own association name, which must match the one on that row class's
        ''' ImmovablesPriceListHeader property, and the argument to GetCollection must equal this
        ''' property's name.
        ''' </summary>
        <VisibleInListView(False)>
        <Association("ImmovablesPriceListHeader-ImmovablesPriceListRowsA")>
        Public ReadOnly Property ImmovablesPriceListRowsA() As XPCollection(Of ImmovablesPriceListRowsA)
            Get
                Return GetCollection(Of ImmovablesPriceListRowsA)("ImmovablesPriceListRowsA")
            End Get
        End Property
        <VisibleInListView(False)>
        <Association("ImmovablesPriceListHeader-ImmovablesPriceListRowsO")>
        Public ReadOnly Property ImmovablesPriceListRowsO() As XPCollection(Of ImmovablesPriceListRowsO)
            Get
                Return GetCollection(Of ImmovablesPriceListRowsO)("ImmovablesPriceListRowsO")
            End Get
        End Property
        <VisibleInListView(False)>
        <Association("ImmovablesPriceListHeader-ImmovablesPriceListRowsC")>
        Public ReadOnly Property ImmovablesPriceListRowsC() As XPCollection(Of ImmovablesPriceListRowsC)
            Get
                Return GetCollection(Of ImmovablesPriceListRowsC)("ImmovablesPriceListRowsC")
            End Get
        End Property
        <VisibleInListView(False)>
        <Association("ImmovablesPriceListHeader-ImmovablesPriceListRowsG")>
        Public ReadOnly Property ImmovablesPriceListRowsG() As XPCollection(Of ImmovablesPriceListRowsG)
            Get
                Return GetCollection(Of ImmovablesPriceListRowsG)("ImmovablesPriceListRowsG")
            End Get
        End Property

    End Class
