' Persistent header that compares two VATReport records, a source and a destination, for one
' CustomersFrom value. It owns the VATCompareDetail rows that hold the per-line comparison. On the
' first save it stamps the creation time and the current user. It also exposes each report's
' VATReportGroup collection for display, with lookups narrowed to groups of the same
' CustomersFrom.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.Xpo.DB
Imports DevExpress.Xpo.Metadata
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Security

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class VATCompare
    Inherits BaseObject

    Private _CustomersFrom As CustomersFrom
    Private _ShortName As String
    Private _ObjectCreated As DateTime
    Private _UserCreated As User
    Private _VATReportSource As VATReport
    Private _VATReportDestination As VATReport

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Base OnSaving runs first. IsNewObject is true only before the first commit, so the stamps
    ''' are written once and later saves leave them unchanged.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            Me.ObjectCreated = GetSQLTime(Session)
            ' Takes the current security user's key and loads the User with that key in this
            ' object's own session, so the stored reference belongs to the same session as this
            ' object.
            Me.UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    ''' <summary>
    ''' Saving with an empty ShortName fails validation in the Save context.
    ''' </summary>
    <RuleRequiredField("VATCompare-ShortName-Save", DefaultContexts.Save)> _
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Public Property VATReportSource() As VATReport
        Get
            Return _VATReportSource
        End Get
        Set(ByVal value As VATReport)
            SetPropertyValue(Of VATReport)("VATReportSource", _VATReportSource, value)
        End Set
    End Property

    Public Property VATReportDestination() As VATReport
        Get
            Return _VATReportDestination
        End Get
        Set(ByVal value As VATReport)
            SetPropertyValue(Of VATReport)("VATReportDestination", _VATReportDestination, value)
        End Set
    End Property

    ''' <summary>
    ''' NonCloneable keeps XAF's clone from copying the stamp. A clone is therefore new and gets its
    ''' own time and user from OnSaving.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    <NonCloneable()> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    ''' <summary>
    ''' Detail rows are loaded through GetCollection under the association name shared with
    ''' VATCompareDetail.VATCompare. The collection is hidden from list and lookup views.
    ''' </summary>
    <Association("VATCompare-VATCompareDetail", GetType(VATCompareDetail)), VisibleInListView(False), VisibleInLookupListView(False)> _
    Public ReadOnly Property VATCompareDetail() As XPCollection(Of VATCompareDetail)
        Get
            Return GetCollection(Of VATCompareDetail)("VATCompareDetail")
        End Get
    End Property

    ''' <summary>
    ''' Returns the source report's own group collection, or Nothing when no source is chosen. The
    ''' criterion limits lookups to groups whose CustomersFrom equals this object's.
    ''' </summary>
    <DataSourceCriteria("CustomersFrom = '@This.CustomersFrom'")> _
     Public ReadOnly Property VATReportGroup_Source() As XPCollection(Of VATReportGroup)
        Get
            If Not VATReportSource Is Nothing Then
                Return VATReportSource.VATReportGroup
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Works the same as the source variant but reads from VATReportDestination.
    ''' </summary>
    <DataSourceCriteria("CustomersFrom = '@This.CustomersFrom'")> _
     Public ReadOnly Property VATReportGroup_Destination() As XPCollection(Of VATReportGroup)
        Get
            If Not VATReportDestination Is Nothing Then
                Return VATReportDestination.VATReportGroup
            Else
                Return Nothing
            End If
        End Get
    End Property

End Class
