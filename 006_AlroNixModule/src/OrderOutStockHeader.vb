' Defines a persistent stock-query header that records which kind of query is run and holds a
' criterion text built against the matching business type. It also owns the OrderOutStockRows that
' belong to it. The query type starts at eNotSet. Once a real type is picked, the appearance rules
' lock that type and reveal the criterion editor, which takes its target type from the private
' ObjectType property. The creating user and time are stamped on first save.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<NavigationItem(False), CreatableItem(False), DefaultClassOptions()>
<DevExpress.ExpressApp.ConditionalAppearance.Appearance("Disable OrderOutStockQueryType", AppearanceItemType:="ViewItem", TargetItems:="OrderOutStockQueryType", Criteria:="OrderOutStockQueryType<>'eNotSet'", Enabled:=False)>
<DevExpress.ExpressApp.ConditionalAppearance.Appearance("Hide Criterion", AppearanceItemType:="ViewItem", TargetItems:="Criterion", Criteria:="OrderOutStockQueryType='eNotSet'", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
Public Class OrderOutStockHeader
    Inherits BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        Me.OrderOutStockQueryType = eOrderOutStockQueryType.eNotSet
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' Only new objects are stamped, so later saves keep the original creation user and time.
        ' The current user is reloaded by key in this object's session because XPO rejects
        ' references to objects that belong to another session.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
        End If
    End Sub

#Region "Ide"
    Dim _OrderOutStockQueryType As eOrderOutStockQueryType
    ''' <summary>
    ''' ImmediatePostData commits the choice at once, so both appearance rules and the criterion
    ''' target re-evaluate without leaving the editor.
    ''' </summary>
    <ImmediatePostData>
    Public Property OrderOutStockQueryType As eOrderOutStockQueryType
        Get
            Return _OrderOutStockQueryType
        End Get
        Set(value As eOrderOutStockQueryType)
            SetPropertyValue("OrderOutStockQueryType", _OrderOutStockQueryType, value)
        End Set
    End Property
    Dim _CustomersFrom As CustomersFrom
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Dim _ShortName As String
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
#End Region
#Region "Audit"
    Dim _UserCreated As User
    <NonCloneable()>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
    Dim _ObjectCreated As Date
    <NonCloneable()>
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Maps the query type to the type the criterion is built against. eInMinimum and
    ''' eStorageComputed both give StorageComputed, and eProduct gives Products. eNotSet or any
    ''' other value falls through to Products.
    ''' </summary>
    Private ReadOnly Property ObjectType() As System.Type
        Get
            Select Case OrderOutStockQueryType
                Case eOrderOutStockQueryType.eInMinimum
                    Return GetType(StorageComputed)
                Case eOrderOutStockQueryType.eProduct
                    Return GetType(Products)
                Case eOrderOutStockQueryType.eStorageComputed
                    Return GetType(StorageComputed)
            End Select

            Return GetType(Products)
        End Get
    End Property

    Dim _Criterion As String
    ''' <summary>
    ''' CriteriaOptions names ObjectType as the source of the criterion's target type, and Size(-1)
    ''' lifts the length limit for long filter strings.
    ''' </summary>
    <DevExpress.ExpressApp.Editors.CriteriaOptions("ObjectType")>
    <Size(-1)>
    <ImmediatePostData()>
    Public Property Criterion As String
        Get
            Return _Criterion
        End Get
        Set(value As String)
            SetPropertyValue("Criterion", _Criterion, value)
        End Set
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <DevExpress.Xpo.Association("OrderOutStockHeader-OrderOutStockRows", GetType(OrderOutStockRows))>
    Public ReadOnly Property OrderOutStockRows As XPCollection(Of OrderOutStockRows)
        Get
            Return GetCollection(Of OrderOutStockRows)("OrderOutStockRows")
        End Get
    End Property
End Class
