' Persistent type record that links a CustomersFrom, a NumberGenerator and a ReportData, and
' carries audit fields for creation time and creator. OnSaving fills the audit fields on the first
' save, and the UI shows them read-only. The other properties are plain persisted values set
' through SetPropertyValue, so change tracking applies to them.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' Both appearance rules use the always-true criterion 1=1, so the ObjectCreated and UserCreated
''' editors are disabled in every view, leaving OnSaving to fill them.
''' </summary>
<DefaultClassOptions()> _
<CreatableItem(False), NavigationItem("BusinessStocks"), AppearanceAttribute("Disable InstallationType-ObjectCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False), AppearanceAttribute("Disable InstallationType-UserCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)> _
Public Class TakeoverProtocolType
    Inherits BaseObject

#Region "Constructor"
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
#End Region

#Region "Overrides"
    ''' <summary>
    ''' The stamping runs only while the object is still new in its session, so later saves keep the
    ''' first creation time and user. The time comes from the database server, and the current user
    ''' is re-fetched by key into this object's own session.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub
#End Region

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _UserCreated As User
    ''' <summary>
    ''' NonCloneable keeps the creator, and below it the creation time, from being copied to a
    ''' clone, so a cloned record is stamped afresh by OnSaving on its first save.
    ''' </summary>
    <NonCloneable()> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    <NonCloneable()> _
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _NumberGenerator As NumberGenerator
    Public Property NumberGenerator As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property

    Private _ReportData As ReportData
    Public Property ReportData() As ReportData
        Get
            Return _ReportData
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue("ReportData", _ReportData, value)
        End Set
    End Property
End Class
