' Persistent records of the module. Phones holds a phone number with its provider, loyalty dates
' and subscription amount. On its first save it stamps the creation time and user, and it creates
' a UniqueObjects record named after the number that points back to it. GLReportRows then uses
' that record together with the chosen GLReport to select report rows. PopupErrorHeader and
' PopupErrorRows form a one-to-many pair that holds error messages, and QueryStatistics stores
' timing and record counts; both stamp creation time and user on first save, the same way Phones
' does.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering

''' <summary>
''' The three Appearance rules use the criteria "1=1", which is always true, so the UniqueObjects,
''' ObjectCreated and UserCreated editors are disabled for every record; those values are set in
''' OnSaving.
''' </summary>
<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
<Appearance("Disable Phones - UniqueObjects", AppearanceItemType.ViewItem, "1=1", TargetItems:="UniqueObjects", Enabled:=False)>
<Appearance("Disable Phones - ObjectCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)>
<Appearance("Disable Phones - UserCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)>
Public Class Phones
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub
    Private _PhoneNumber As String
    ''' <summary>
    ''' The uniqueness rule is evaluated BeforeTransaction, so it checks against stored records and
    ''' not against unsaved ones in the same object space. Both rules run in the Save context.
    ''' </summary>
    <RuleRequiredField("Phones - PhoneNumber", DefaultContexts.Save)>
    <RuleUniqueValue("Phones.PhoneNumber.RuleUniqueValue", DefaultContexts.Save, CriteriaEvaluationBehavior:=CriteriaEvaluationBehavior.BeforeTransaction)>
    Public Property PhoneNumber() As String
        Get
            Return _PhoneNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("PhoneNumber", _PhoneNumber, value)
        End Set
    End Property
    Private _PhoneProvider As Customers
    Public Property PhoneProvider() As Customers
        Get
            Return _PhoneProvider
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("PhoneProvider", _PhoneProvider, value)
        End Set
    End Property
    Private _DateLoyalityStart As Date
    Public Property DateLoyalityStart() As Date
        Get
            Return _DateLoyalityStart
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateLoyalityStart", _DateLoyalityStart, value)
        End Set
    End Property
    Private _DateLoyalityEnd As Date
    Public Property DateLoyalityEnd() As Date
        Get
            Return _DateLoyalityEnd
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateLoyalityEnd", _DateLoyalityEnd, value)
        End Set
    End Property
    Private _AmountHUF_Subscription As Double
    Public Property AmountHUF_Subscription() As Double
        Get
            Return _AmountHUF_Subscription
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountHUF_Subscription", _AmountHUF_Subscription, value)
        End Set
    End Property
    Private _ObjectCreated As Date
    ''' <summary>
    ''' NonCloneable: a cloned record does not copy this stamp; it gets its own in OnSaving.
    ''' </summary>
    <NonCloneable>
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    <NonCloneable>
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property


    Private _UniqueObjects As UniqueObjects
    Public Property UniqueObjects() As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property


    ''' <summary>
    ''' Runs on every save but acts only while the record is new, so the stamps and the
    ''' UniqueObjects link are set once.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        If Session.IsNewObject(Me) Then
            ObjectCreated = AlroNix.[Module].GeneralFunction.GetSQLTime(Session)
            ' Loads the current security user by key in this session, so the reference belongs to
            ' the session being saved.
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))


            ' The UniqueObjects name is taken from PhoneNumber at the first save; later edits of
            ' PhoneNumber do not rename it.
            Me.UniqueObjects = New UniqueObjects(Session)
            Me.UniqueObjects.Name = Me.PhoneNumber
            Me.UniqueObjects.Phones = Me
            Me.UniqueObjects.Save()

        End If

    End Sub

    Private _GLReport As GLReport
    ''' <summary>
    ''' ImmediatePostData: the value is posted as soon as it changes in the editor, so GLReportRows,
    ''' which depends on it, can be refreshed.
    ''' </summary>
    <ImmediatePostData(True)>
    Public Property GLReport() As GLReport
        Get
            Return _GLReport
        End Get
        Set(value As GLReport)
            SetPropertyValue("GLReport", _GLReport, value)
        End Set
    End Property
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property GLReportRows() As XPCollection(Of GLReportRows)
        Get
            ' The filter needs both keys; if either reference is empty the property returns
            ' Nothing rather than an empty collection.
            If Me.GLReport IsNot Nothing AndAlso Me.UniqueObjects IsNot Nothing Then


                Dim _Params As XPCollection(Of GLReportRows)

                ' This is not an association, so each read builds a new collection filtered on
                ' both Oids. For example, it returns the rows of the chosen report that belong to
                ' this phone's UniqueObjects record.
                _Params = New XPCollection(Of GLReportRows)(Session, CriteriaOperator.Parse("GLReport.Oid=? and UniqueObjects.Oid=?", Me.GLReport.Oid, Me.UniqueObjects.Oid))

                Return _Params

            Else
                Return Nothing
            End If

        End Get
    End Property
End Class
<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class PopupErrorHeader
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub
    ''' <summary>
    ''' The association name must match the one on PopupErrorRows.PopupErrorHeader so that XPO can
    ''' pair the two ends.
    ''' </summary>
    <Association("PopupErrorHeader-PopupErrorRows", GetType(PopupErrorRows))>
    Public ReadOnly Property PopupErrorRows() As XPCollection(Of PopupErrorRows)
        Get
            Return GetCollection(Of PopupErrorRows)("PopupErrorRows")
        End Get
    End Property

End Class
<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class PopupErrorRows
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    Private _PopupErrorHeader As PopupErrorHeader
    ''' <summary>
    ''' This is the reference end of the pair; XPO keeps the header's PopupErrorRows collection in
    ''' step with it.
    ''' </summary>
    <Association("PopupErrorHeader-PopupErrorRows", GetType(PopupErrorHeader))>
    Public Property PopupErrorHeader() As PopupErrorHeader
        Get
            Return _PopupErrorHeader
        End Get
        Set(ByVal value As PopupErrorHeader)
            SetPropertyValue("PopupErrorHeader", _PopupErrorHeader, value)
        End Set
    End Property


    Private _ErrorMessage As String
    ''' <summary>
    ''' Unlimited size, so long messages are not cut to the default column size.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ErrorMessage", _ErrorMessage, value)
        End Set
    End Property

    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    <NonCloneable>
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    <NonCloneable>
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' Stamps the time and user only on the first save, as Phones does.
        If Session.IsNewObject(Me) Then
            ObjectCreated = AlroNix.[Module].GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
        End If

    End Sub


End Class
<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class QueryStatistics
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    ''' <summary>
    ''' Uses the same first-save stamping as Phones and PopupErrorRows.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        If Session.IsNewObject(Me) Then
            ObjectCreated = AlroNix.[Module].GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
        End If

    End Sub

    Private _ObjectName As String
    <Size(255)>
    Public Property ObjectName() As String
        Get
            Return _ObjectName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ObjectName", _ObjectName, value)
        End Set
    End Property


    Private _ObjectKey As Guid
    Public Property ObjectKey() As Guid
        Get
            Return _ObjectKey
        End Get
        Set(ByVal value As Guid)
            SetPropertyValue("ObjectKey", _ObjectKey, value)
        End Set
    End Property

    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    <NonCloneable>
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    <NonCloneable>
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property


    Private _TimeStart As Date

    Public Property TimeStart() As Date
        Get
            Return _TimeStart
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("TimeStart", _TimeStart, value)
        End Set
    End Property

    Private _TimeStop As Date

    Public Property TimeStop() As Date
        Get
            Return _TimeStop
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("TimeStop", _TimeStop, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; nothing in this class derives it from TimeStart and TimeStop.
    ''' </summary>
    Private _TimeEllapsed As TimeSpan

    Public Property TimeEllapsed() As TimeSpan
        Get
            Return _TimeEllapsed
        End Get
        Set(ByVal value As TimeSpan)
            SetPropertyValue("TimeEllapsed", _TimeEllapsed, value)
        End Set
    End Property

    ''' <summary>
    ''' Starts at 0 until a caller sets the number of records.
    ''' </summary>
    Private _RecordNumber As Long = 0

    Public Property RecordNumber() As Long
        Get
            Return _RecordNumber
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("RecordNumber", _RecordNumber, value)
        End Set
    End Property

End Class
