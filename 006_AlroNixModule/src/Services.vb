' Persistent service catalogue entry holding names, HUF and DEV list and cost prices, a unit, a
' VAT rate, an optional recipe and a place in the business directory tree. AfterConstruction
' stamps a new service with the database server time, the current user and the default VAT, and
' the creation fields are read-only in every view. Saving requires a short name, a unit, a VAT and
' a list price above zero. Services_BusinessDirectory builds a flat list of directories from
' MasterBusinessDirectory by depth-first recursion and rebuilds it on every read.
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
<Appearance("Disable ObjectCreated and UserCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated;UserCreated", Enabled:=False)>
Public Class Services
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' Runs when the object is first created, not when it is loaded, so the stamp records creation
    ''' time rather than first save. The current user is fetched by key into this object's session
    ''' because XPO rejects references to objects from another session.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ObjectCreated = GeneralFunction.GetSQLTime(Session)
        UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        ' Picks a VAT whose DefaultForBusinnes is true. When none matches, FindObject returns
        ' Nothing, and the required VAT rule then blocks saving until a VAT is chosen.
        VAT = Session.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes='True'"))
    End Sub

    ''' <summary>
    ''' RowGroup1 and RowGroup2 are plain strings with no logic in this class.
    ''' </summary>
    Private _RowGroup1 As String
    Public Property RowGroup1() As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RowGroup1", _RowGroup1, value)
        End Set
    End Property

    Private _RowGroup2 As String
    Public Property RowGroup2() As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RowGroup2", _RowGroup2, value)
        End Set
    End Property

    Private _ShortName As String
    <RuleRequiredField("Services-ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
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

    Private _CustomsTariffs As CustomsTariffs
    Public Property CustomsTariffs() As CustomsTariffs
        Get
            Return _CustomsTariffs
        End Get
        Set(ByVal value As CustomsTariffs)
            SetPropertyValue("CustomsTariffs", _CustomsTariffs, value)
        End Set
    End Property

    Private _ListPriceHUF As Double = 0
    ''' <summary>
    ''' The field starts at 0, so a new service cannot be saved until a positive price is entered.
    ''' For example, 0 or -5 is rejected and 0.01 is accepted.
    ''' </summary>
    <RuleRequiredField("", DefaultContexts.Save), RuleValueComparison("Services-ListPriceHUF 0<", DefaultContexts.Save, ValueComparisonType.GreaterThan, 0)>
    Public Property ListPriceHUF() As Double
        Get
            Return _ListPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ListPriceHUF", _ListPriceHUF, value)
        End Set
    End Property

    ''' <summary>
    ''' The DEV and cost prices are stored independently. Nothing in this class converts between HUF
    ''' and DEV or checks one value against another.
    ''' </summary>
    Private _ListPriceDEV As Double = 0
    Public Property ListPriceDEV() As Double
        Get
            Return _ListPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ListPriceDEV", _ListPriceDEV, value)
        End Set
    End Property

    Private _CostPriceHUF As Double = 0
    Public Property CostPriceHUF() As Double
        Get
            Return _CostPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CostPriceHUF", _CostPriceHUF, value)
        End Set
    End Property

    Private _CostPriceDEV As Double = 0
    Public Property CostPriceDEV() As Double
        Get
            Return _CostPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CostPriceDEV", _CostPriceDEV, value)
        End Set
    End Property

    Private _Units As Units
    <RuleRequiredField("Services-Units", DefaultContexts.Save)>
    Public Property Units() As Units
        Get
            Return _Units
        End Get
        Set(ByVal value As Units)
            SetPropertyValue("Units", _Units, value)
        End Set
    End Property

    Private _VAT As VAT
    <RuleRequiredField("Services-VAT", DefaultContexts.Save)>
    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue("VAT", _VAT, value)
        End Set
    End Property

    Private _Recipe As Recipe
    Public Property Recipe() As Recipe
        Get
            Return _Recipe
        End Get
        Set(ByVal value As Recipe)
            SetPropertyValue("Recipe", _Recipe, value)
        End Set
    End Property

    ''' <summary>
    ''' NonCloneable on both creation fields, so a copied service does not take over the original's
    ''' stamp.
    ''' </summary>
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

    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    <NonCloneable()>
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    ''' <summary>
    ''' Root of the list built by Services_BusinessDirectory; when this is Nothing, that list is
    ''' empty.
    ''' </summary>
    Private _MasterBusinessDirectory As BusinessDirectory
    Public Property MasterBusinessDirectory() As BusinessDirectory
        Get
            Return _MasterBusinessDirectory
        End Get
        Set(ByVal value As BusinessDirectory)
            SetPropertyValue("MasterBusinessDirectory", _MasterBusinessDirectory, value)
        End Set
    End Property

    ''' <summary>
    ''' NonPersistent, so the value is held only in memory on this object and starts at 0 for each
    ''' created or loaded instance. SetPropertyValue still raises change notifications, so bound
    ''' editors update.
    ''' </summary>
    Private _QTT_Will As Double
    <NonPersistent>
    Public Property QTT_Will() As Double
        Get
            Return _QTT_Will
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Will", _QTT_Will, value)
        End Set
    End Property
    ''' <summary>
    ''' Unlike the ProductsGroups version, this property sets no visibility attributes. The
    ''' collection uses the criterion 1=2 so it loads no rows. It is filled only with the master
    ''' and, when the master's Children is non-empty, its nested directories.
    ''' </summary>
    Public ReadOnly Property Services_BusinessDirectory As XPCollection(Of BusinessDirectory)
        Get
            Dim _BusinessDirectoryList As New XPCollection(Of BusinessDirectory)(Session, CriteriaOperator.Parse("1=2"))
            If MasterBusinessDirectory IsNot Nothing Then
                If MasterBusinessDirectory.Children.Count > 0 Then
                    _BusinessDirectoryList.Add(MasterBusinessDirectory)
                    Me.RecursiveBusinessDirectory(_BusinessDirectoryList, MasterBusinessDirectory.NestedBusinessDirectory)
                Else
                    _BusinessDirectoryList.Add(MasterBusinessDirectory)
                End If
            End If
            Return _BusinessDirectoryList
        End Get
    End Property

    ''' <summary>
    ''' Depth-first, parent before children. Each nested directory is appended, and those with
    ''' non-empty Children are descended into through their own NestedBusinessDirectory. For a
    ''' master M with nested A (non-empty Children, nested A1) and B (empty Children), the list is
    ''' M, A, A1, B.
    ''' </summary>
    Private Sub RecursiveBusinessDirectory(ByVal _BusinessDirectoryList As XPCollection(Of BusinessDirectory), _
                ByVal _NestedBusinessDirectory As XPCollection(Of BusinessDirectory))
        If _NestedBusinessDirectory IsNot Nothing Then
            For Each _BusinessDirectory In _NestedBusinessDirectory
                If _BusinessDirectory.Children.Count > 0 Then
                    _BusinessDirectoryList.Add(_BusinessDirectory)
                    RecursiveBusinessDirectory(_BusinessDirectoryList, _BusinessDirectory.NestedBusinessDirectory)
                Else
                    _BusinessDirectoryList.Add(_BusinessDirectory)
                End If
            Next
        End If
    End Sub
End Class
