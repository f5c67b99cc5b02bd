' Defines a persistent XPO business object for a review header tied to an APCSheetByProducts
' record. It holds a description, an attached file, a review date and the report template used for
' printing, plus audit fields for creation time and user. The audit fields are filled once in
' OnSaving, only while the object is new, and appearance rules keep them read-only in views. Child
' rows and photos are not stored as associations. Instead, each read of those collection
' properties runs a fresh query for objects whose APCSheetReviewHeader reference equals this
' instance.
Imports System
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' The criteria "1=1" matches every object, so the ObjectCreated and UserCreated editors are
''' disabled in every view and these values can only come from OnSaving.
''' </summary>
<DefaultClassOptions>
<NavigationItem(False), CreatableItem(False)> _
<DefaultProperty("Description")> _
<Appearance("APCSheetHeader - Disable ObjectCreated all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)> _
<Appearance("APCSheetHeader - Disable UserCreated all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)> _
Public Class APCSheetReviewHeader
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' This only runs on the first save, so later saves keep the original timestamp and user.
        ' The time is whatever GeneralFunction.GetSQLTime returns for this session.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current security user is looked up by its key in this object's own Session, so
            ' the stored reference belongs to the same session as the header.
            UserCreated = Session.GetObjectByKey(Of Global.DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Private _APCSheetByProducts As APCSheetByProducts
    Public Property APCSheetByProducts() As APCSheetByProducts
        Get
            Return _APCSheetByProducts
        End Get
        Set(ByVal value As APCSheetByProducts)
            SetPropertyValue(Of APCSheetByProducts)("APCSheetByProducts", _APCSheetByProducts, value)
        End Set
    End Property

    Private _Description As String
    <Size(SizeAttribute.Unlimited)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    Private _FileData As FileData
    Public Property FileData As FileData
        Get
            Return _FileData
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)("FileData", _FileData, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    ''' <summary>
    ''' NonCloneable keeps the audit values from being copied onto a clone. The clone, being new,
    ''' then gets its own values when it is first saved.
    ''' </summary>
    <NonCloneable>
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As User
    <NonCloneable>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _ReportData As ReportData
    Public Property ReportData As ReportData
        Get
            Return _ReportData
        End Get
        Set(value As ReportData)
            SetPropertyValue(Of ReportData)("ReportData", _ReportData, value)
        End Set
    End Property

    Private _ReviewDate As DateTime
    Public Property ReviewDate As DateTime
        Get
            Return _ReviewDate
        End Get
        Set(value As DateTime)
            SetPropertyValue("ReviewDate", _ReviewDate, value)
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new XPCollection filtered on APCSheetReviewHeader equal to Me. Results
    ''' are not cached, so callers holding one instance do not see rows added through another.
    ''' </summary>
    Public ReadOnly Property APCSheetReviewRows As XPCollection(Of APCSheetReviewRows)
        Get
            Return New XPCollection(Of APCSheetReviewRows)(Session, CriteriaOperator.Parse("APCSheetReviewHeader=?", Me))
        End Get
    End Property

    Public ReadOnly Property APCSheetReviewHeaderPhotos As XPCollection(Of APCSheetReviewHeaderPhotos)
        Get
            ' This uses the same per-read query as APCSheetReviewRows, here over the photo objects
            ' that reference this header.
            Return New XPCollection(Of APCSheetReviewHeaderPhotos)(Session, CriteriaOperator.Parse("APCSheetReviewHeader=?", Me))
        End Get
    End Property

End Class
