' Product group category, built on HCategory, with a required short name, an unbounded
' description, an optional report and document path, and attached documents.
' ProductsGroups_BusinessDirectory builds a flat list from MasterBusinessDirectory by walking its
' nested directories depth-first through RecursiveBusinessDirectory. The list is rebuilt on every
' read and is never stored.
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
Imports System.Drawing
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.Persistent.Validation.ValidationResult
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.LookAndFeel
Imports DevExpress.ExpressApp.DemoData
Imports DevExpress.ExpressApp.Demos
Imports DevExpress.ExpressApp.Security
<DefaultClassOptions(), NavigationItem("BusinessStocks")>
Public Class ProductsGroups
    Inherits HCategory


    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    Private _ShortName As String
    <RuleRequiredField("ProductsGroups - ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Size(-1) maps to an unlimited-length text column instead of the default string size.
    ''' </summary>
    <Size(-1)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    ''' <summary>
    ''' Optional reference to a stored report; nothing in this class reads it.
    ''' </summary>
    Private _ReportData As DevExpress.Persistent.BaseImpl.ReportData
    Public Property ReportData() As DevExpress.Persistent.BaseImpl.ReportData
        Get
            Return _ReportData
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.ReportData)
            SetPropertyValue("ReportData", _ReportData, value)
        End Set
    End Property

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
    ''' Aggregated, so the attached documents belong to the group and are removed with it.
    ''' </summary>
    <VisibleInListView(False),
     Association("ProductsGroups-ProductsGroupsDocumentations", GetType(ProductsGroupsDocumentations)),
     Aggregated>
    Public ReadOnly Property ProductsGroupsDocumentations() As XPCollection(Of ProductsGroupsDocumentations)
        Get
            Return GetCollection(Of ProductsGroupsDocumentations)("ProductsGroupsDocumentations")
        End Get
    End Property

    <DevExpress.Persistent.Base.VisibleInListView(False),
     DevExpress.Persistent.Base.VisibleInLookupListView(False)>
    Public ReadOnly Property ProductsGroups_BusinessDirectory As XPCollection(Of BusinessDirectory)
        Get
            ' The criterion 1=2 never matches, so the collection loads nothing from the database
            ' and holds only the directories added below.
            Dim _BusinessDirectoryList As New XPCollection(Of BusinessDirectory)(Session, CriteriaOperator.Parse("1=2"))
            ' With no master directory, the empty list is returned. The master is added in both
            ' branches; only the descent into NestedBusinessDirectory depends on Children being
            ' non-empty.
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


    Private _DocumentPath As String
    <Size(900)>
    Public Property DocumentPath() As String
        Get
            Return _DocumentPath
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentPath", _DocumentPath, value)
        End Set
    End Property


    ''' <summary>
    ''' Appends each directory of _NestedBusinessDirectory to the shared list. Where that
    ''' directory's Children is non-empty, it descends into its NestedBusinessDirectory before
    ''' moving on, which gives parent-first order. Example: master M has non-empty Children and
    ''' nested A and B; A has non-empty Children and nested A1; B has empty Children. The list is
    ''' then M, A, A1, B.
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
