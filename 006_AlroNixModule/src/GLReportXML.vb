' Stores a pair of unbounded strings, ViewID and XMLInfo, against a GLReport, one record per
' stored string pair. The report link is a plain reference with no association, so these records
' are found by querying on GLReport rather than through a collection. The record is hidden from
' navigation and the New menu and keeps the default deferred deletion.
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.Utils.Layout
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' Without a DeferredDeletion attribute, deleted records are marked rather than physically removed.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class GLReportXML
    Inherits BaseObject


    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false.
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    ''' <summary>
    ''' This is a plain foreign key with no Association, so GLReport has no XPO collection of these
    ''' records.
    ''' </summary>
    Private _GLReport As GLReport
    Public Property GLReport() As GLReport
        Get
            Return Me._GLReport
        End Get
        Set(ByVal value As GLReport)
            SetPropertyValue("GLReport", Me._GLReport, value)
        End Set
    End Property

    Private _ViewID As String
    ''' <summary>
    ''' Size(-1) maps the column to unlimited length; without it XPO would cap the string at its
    ''' default size of 100 characters.
    ''' </summary>
    <Size(-1)> _
    Public Property ViewID() As String
        Get
            Return Me._ViewID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ViewID", Me._ViewID, value)
        End Set
    End Property

    Private _XMLInfo As String
    ''' <summary>
    ''' Also unlimited, since the stored text can be far longer than the default column size.
    ''' </summary>
    <Size(-1)> _
    Public Property XMLInfo() As String
        Get
            Return Me._XMLInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue("XMLInfo", Me._XMLInfo, value)
        End Set
    End Property

End Class
