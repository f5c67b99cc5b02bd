' Persistent installation record, built on HCategory, with a generated document number, a creation
' stamp, and child collections of attached documents and product quantities. Numbering and
' stamping both happen in OnSaving, after the base save logic runs. An empty DocumentNumber is
' filled from the InstallationType's number generator, and a new object gets the database server
' time and the current security user. The creation fields are read-only in every view, because
' their appearance rules use the criterion 1=1, which is true for every object.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.XtraScheduler
Imports DevExpress.Xpo
Imports DevExpress.Utils
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.Persistent.Validation.ValidationResult
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.LookAndFeel
Imports DevExpress.ExpressApp.DemoData
Imports DevExpress.ExpressApp.Demos
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.ConditionalAppearance
<DefaultClassOptions(), NavigationItem("BusinessStocks")>
<Appearance("Installation - ObjectCreated Disable all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)>
<Appearance("Installation - UserCreated Disable all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)>
Public Class Installation
    Inherits HCategory


    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
       
    End Sub
 
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        'Ha nincs documentumSorszám feltöltve
        If String.IsNullOrEmpty(Me.DocumentNumber) AndAlso _InstallationType IsNot Nothing AndAlso _InstallationType.NumberGenerator IsNot Nothing Then
            ' Runs on every save while DocumentNumber is empty, so a cleared number is
            ' regenerated. No number is generated while InstallationType or its
            ' NumberGenerator is not set.
            Me.DocumentNumber = CStr(_InstallationType.NumberGenerator.GetNewNumber(_InstallationType.NumberGenerator, "", ""))
        End If
        ' The stamp is taken at first save rather than at construction, so ObjectCreated records
        ' when the row reached the database. The current user is reloaded by key into this
        ' object's session because XPO rejects references to objects that belong to another
        ' session.
        If Session.IsNewObject(Me) Then
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
            Me.UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    ''' <summary>
    ''' NonCloneable keeps a copied installation from inheriting this number. The copy is numbered
    ''' by OnSaving when it is saved with a numbered InstallationType.
    ''' </summary>
    Private _DocumentNumber As String
    <NonCloneable()>
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    ''' <summary>
    ''' New objects start with True; loaded objects take the stored value.
    ''' </summary>
    Private _IsParent As Boolean = True
    Public Property IsParent() As Boolean
        Get
            Return _IsParent
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsParent", _IsParent, value)
        End Set
    End Property
    ''' <summary>
    ''' Changing the type after a number exists does not renumber the record, since OnSaving fills
    ''' DocumentNumber only while it is empty.
    ''' </summary>
    Private _InstallationType As InstallationType
    Public Property InstallationType() As InstallationType
        Get
            Return _InstallationType
        End Get
        Set(ByVal value As InstallationType)
            SetPropertyValue("InstallationType", _InstallationType, value)
        End Set
    End Property


    ''' <summary>
    ''' Both creation fields are NonCloneable, so a copy is stamped again by OnSaving as a new
    ''' object instead of keeping the original's values.
    ''' </summary>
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

    Private _ObjectCreated As DateTime
    <NonCloneable()>
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    ''' <summary>
    ''' Hidden from property grids and from both detail and list views, so it is not edited through
    ''' the UI.
    ''' </summary>
    Private _TakeoverProtocolRows As TakeoverProtocolRows
    <Browsable(False), VisibleInDetailView(False), VisibleInListView(False)>
    Public Property TakeoverProtocolRows() As TakeoverProtocolRows
        Get
            Return _TakeoverProtocolRows
        End Get
        Set(ByVal value As TakeoverProtocolRows)
            SetPropertyValue("TakeoverProtocolRows", _TakeoverProtocolRows, value)
        End Set
    End Property


    ''' <summary>
    ''' Aggregated, so the attached documents are treated as part of the installation: they are
    ''' edited inside its detail view and deleted together with it.
    ''' </summary>
    <DevExpress.Persistent.Base.VisibleInListView(False),
    Association("Installation-InstallationDocumentations", GetType(InstallationDocumentations)),
    Aggregated()>
    Public ReadOnly Property InstallationDocumentations() As XPCollection(Of InstallationDocumentations)
        Get
            Return GetCollection(Of InstallationDocumentations)("InstallationDocumentations")
        End Get
    End Property


    ''' <summary>
    ''' Not aggregated, unlike the documents, so product rows are linked and unlinked rather than
    ''' owned. The other end is InstallationProductsVariable.Installation.
    ''' </summary>
    <DevExpress.Persistent.Base.VisibleInListView(False),
    Association("Installation-InstallationProductsVariable", GetType(InstallationProductsVariable))>
    Public ReadOnly Property InstallationProductsVariable() As XPCollection(Of InstallationProductsVariable)
        Get
            Return GetCollection(Of InstallationProductsVariable)("InstallationProductsVariable")
        End Get
    End Property

End Class
