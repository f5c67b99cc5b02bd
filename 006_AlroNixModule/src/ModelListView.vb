' Defines two persistent XPO classes that keep list-view settings in the database. One record is
' kept per view, holding view-level flags and pivot settings. One record is kept per column,
' holding editor, lookup, sorting, grouping, summary and formatting options. A column points to
' its view through a reference property, and the view reads its columns back by querying on that
' reference. Every setter goes through SetPropertyValue, so the session tracks changes and saves
' them with the object.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Data
Imports System.ComponentModel


''' <summary>
''' DeferredDeletion(False) makes a delete remove the database row at once instead of flagging it.
''' The explicit NavigationItem(False) and CreatableItem(False) keep the class out of navigation and
''' the New action.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> <DeferredDeletion(False)> _
Public Class ModelListView
    Inherits BaseObject
    ''' <summary>
    ''' XPO creates and loads instances through this session constructor, and the object belongs to
    ''' that session.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' Runs only when an object is created in code, not when it is loaded. Nothing is assigned
    ''' here, so new records start with each field's type default.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' A bare Guid rather than an object reference, so XPO stores the value with no foreign key and
    ''' loads no object for it.
    ''' </summary>
    Private _MasterObject As Guid
    Public Property MasterObject() As Guid
        Get
            Return Me._MasterObject
        End Get
        Set(ByVal value As Guid)
            ' SetPropertyValue writes the field, raises a change notification under this name and
            ' marks the object modified when the value changes. The name must match the property
            ' for change tracking to work.
            SetPropertyValue("MasterObject", Me._MasterObject, value)
        End Set
    End Property

    Private _EditorType As String
    ''' <summary>
    ''' Size(255) sizes the database column for 255 characters.
    ''' </summary>
    <Size(255)> _
    Public Property EditorType() As String
        Get
            Return Me._EditorType
        End Get
        Set(ByVal value As String)
            SetPropertyValue("EditorType", Me._EditorType, value)
        End Set
    End Property

    ''' <summary>
    ''' View flags like this one start as False on new records.
    ''' </summary>
    Private _IsFooterVisible As Boolean
    Public Property IsFooterVisible() As Boolean
        Get
            Return Me._IsFooterVisible
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsFooterVisible", Me._IsFooterVisible, value)
        End Set
    End Property

    Private _IsGroupPanelVisible As Boolean
    Public Property IsGroupPanelVisible() As Boolean
        Get
            Return Me._IsGroupPanelVisible
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsGroupPanelVisible", Me._IsGroupPanelVisible, value)
        End Set
    End Property


    ''' <summary>
    ''' Stored flags only; nothing in this class applies them to a grid.
    ''' </summary>
    Private _ShowAutoFilterRow As Boolean
    Public Property ShowAutoFilterRow() As Boolean
        Get
            Return Me._ShowAutoFilterRow
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("ShowAutoFilterRow", Me._ShowAutoFilterRow, value)
        End Set
    End Property

    Private _ShowFindPanel As Boolean
    Public Property ShowFindPanel() As Boolean
        Get
            Return Me._ShowFindPanel
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("ShowFindPanel", Me._ShowFindPanel, value)
        End Set
    End Property

    ''' <summary>
    ''' Identifies the view record by text; nothing in these classes keeps it unique.
    ''' </summary>
    Private _Id As String
    <Size(255)> _
    Public Property Id() As String
        Get
            Return Me._Id
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Id", Me._Id, value)
        End Set
    End Property


    Private _PivotSettings As String
    ''' <summary>
    ''' Size(-1) maps to an unlimited text column, so long serialized settings fit.
    ''' </summary>
    <Size(-1)> _
    Public Property PivotSettings() As String
        Get
            Return Me._PivotSettings
        End Get
        Set(ByVal value As String)
            SetPropertyValue("PivotSettings", Me._PivotSettings, value)
        End Set
    End Property

    ''' <summary>
    ''' Not an association: each read runs a new query for columns whose ModelListView is this
    ''' object. Callers get a new collection on every access, so code that reuses the list should
    ''' hold on to one instance instead of rereading it.
    ''' </summary>
    Public ReadOnly Property ModelListViewColumn() As XPCollection(Of ModelListViewColumn)
        Get
            Return New XPCollection(Of ModelListViewColumn)(Session, CriteriaOperator.Parse("ModelListView=?", Me))
        End Get
    End Property
End Class

''' <summary>
''' Same persistence and visibility options as the view class.
''' </summary>
<DefaultClassOptions, CreatableItem(False)> <NavigationItem(False)> <DeferredDeletion(False)> _
Public Class ModelListViewColumn
    Inherits BaseObject
    ''' <summary>
    ''' The same session constructor XPO uses for every persistent class.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' As for the view, runs only for newly created columns and assigns nothing.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' The only link between a column and its view; the view's column list is derived entirely from
    ''' this reference.
    ''' </summary>
    Private _ModelListView As ModelListView
    Public Property ModelListView() As ModelListView
        Get
            Return Me._ModelListView
        End Get
        Set(ByVal value As ModelListView)
            ' Assigning a view here is what lets that view's ModelListViewColumn query find this
            ' column.
            SetPropertyValue("ModelListView", Me._ModelListView, value)
        End Set
    End Property

    Private _HideValueIfZero As Boolean
    Public Property HideValueIfZero() As Boolean
        Get
            Return Me._HideValueIfZero
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("HideValueIfZero", Me._HideValueIfZero, value)
        End Set
    End Property


    Private _InLineCriteria As String
    ''' <summary>
    ''' Unlimited length, like the other criteria text properties.
    ''' </summary>
    <Size(-1)> _
    Public Property InLineCriteria() As String
        Get
            Return Me._InLineCriteria
        End Get
        Set(ByVal value As String)
            SetPropertyValue("InLineCriteria", Me._InLineCriteria, value)
        End Set
    End Property

    Private _InLineEdit As Boolean
    Public Property InLineEdit() As Boolean
        Get
            Return Me._InLineEdit
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("InLineEdit", Me._InLineEdit, value)
        End Set
    End Property

    ''' <summary>
    ''' Editor type names are kept as plain text of up to 255 characters.
    ''' </summary>
    Private _PropertyEditorType As String
    <Size(255)> _
    Public Property PropertyEditorType() As String
        Get
            Return Me._PropertyEditorType
        End Get
        Set(ByVal value As String)
            SetPropertyValue("PropertyEditorType", Me._PropertyEditorType, value)
        End Set
    End Property


    Private _AllowEdit As Boolean
    Public Property AllowEdit() As Boolean
        Get
            Return Me._AllowEdit
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("AllowEdit", Me._AllowEdit, value)
        End Set
    End Property

    Private _AllowSort As Boolean
    Public Property AllowSort() As Boolean
        Get
            Return Me._AllowSort
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("AllowSort", Me._AllowSort, value)
        End Set
    End Property

    ''' <summary>
    ''' XPO stores enum properties such as this one as their underlying integer values.
    ''' </summary>
    Private _GroupInterval As GroupInterval
    Public Property GroupInterval() As GroupInterval
        Get
            Return Me._GroupInterval
        End Get
        Set(ByVal value As GroupInterval)
            SetPropertyValue("GroupInterval", Me._GroupInterval, value)
        End Set
    End Property

    Private _ImmediatePostData As Boolean
    Public Property ImmediatePostData() As Boolean
        Get
            Return Me._ImmediatePostData
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("ImmediatePostData", Me._ImmediatePostData, value)
        End Set
    End Property

    Private _IsPassword As Boolean
    Public Property IsPassword() As Boolean
        Get
            Return Me._IsPassword
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsPassword", Me._IsPassword, value)
        End Set
    End Property

    Private _LookupEditorMode As LookupEditorMode
    Public Property LookupEditorMode() As LookupEditorMode
        Get
            Return Me._LookupEditorMode
        End Get
        Set(ByVal value As LookupEditorMode)
            SetPropertyValue("LookupEditorMode", Me._LookupEditorMode, value)
        End Set
    End Property

    ''' <summary>
    ''' A new record starts with the first enum value, None.
    ''' </summary>
    Private _SortOrder As ColumnSortOrder
    Public Property SortOrder() As ColumnSortOrder
        Get
            Return Me._SortOrder
        End Get
        Set(ByVal value As ColumnSortOrder)
            SetPropertyValue("SortOrder", Me._SortOrder, value)
        End Set
    End Property

    ''' <summary>
    ''' Criteria and property paths are kept here as unparsed text; nothing in the class checks that
    ''' they are valid.
    ''' </summary>
    Private _DataSourceCriteria As String
    <Size(-1)> _
    Public Property DataSourceCriteria() As String
        Get
            Return Me._DataSourceCriteria
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DataSourceCriteria", Me._DataSourceCriteria, value)
        End Set
    End Property

    Private _DataSourceProperty As String
    <Size(-1)> _
    Public Property DataSourceProperty() As String
        Get
            Return Me._DataSourceProperty
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DataSourceProperty", Me._DataSourceProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' A separate criteria text kept alongside DataSourceCriteria; both are unlimited-length
    ''' strings.
    ''' </summary>
    Private _DataSourcePropertyIsNullCriteria As String
    <Size(-1)> _
    Public Property DataSourcePropertyIsNullCriteria() As String
        Get
            Return Me._DataSourcePropertyIsNullCriteria
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DataSourcePropertyIsNullCriteria", Me._DataSourcePropertyIsNullCriteria, value)
        End Set
    End Property

    Private _LookupProperty As String
    <Size(255)> _
    Public Property LookupProperty() As String
        Get
            Return Me._LookupProperty
        End Get
        Set(ByVal value As String)
            SetPropertyValue("LookupProperty", Me._LookupProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Unlimited length, so long member paths or descriptions fit.
    ''' </summary>
    Private _ModelMember As String
    <Size(-1)> _
    Public Property ModelMember() As String
        Get
            Return Me._ModelMember
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ModelMember", Me._ModelMember, value)
        End Set
    End Property

    Private _PropertyName As String
    <Size(255)> _
    Public Property PropertyName() As String
        Get
            Return Me._PropertyName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("PropertyName", Me._PropertyName, value)
        End Set
    End Property

    ''' <summary>
    ''' Has no Size attribute, so XPO uses its default string column size of 100 characters.
    ''' </summary>
    Private _DisplayFormat As String
    Public Property DisplayFormat() As String
        Get
            Return Me._DisplayFormat
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DisplayFormat", Me._DisplayFormat, value)
        End Set
    End Property

    ''' <summary>
    ''' The same default size of 100 characters applies to the edit mask.
    ''' </summary>
    Private _EditMask As String
    Public Property EditMask() As String
        Get
            Return Me._EditMask
        End Get
        Set(ByVal value As String)
            SetPropertyValue("EditMask", Me._EditMask, value)
        End Set
    End Property

    ''' <summary>
    ''' Ordering and size numbers are Long and start at 0 on new records.
    ''' </summary>
    Private _GroupIndex As Long
    Public Property GroupIndex() As Long
        Get
            Return Me._GroupIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("GroupIndex", Me._GroupIndex, value)
        End Set
    End Property

    Private _MaxLength As Long
    Public Property MaxLength() As Long
        Get
            Return Me._MaxLength
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("MaxLength", Me._MaxLength, value)
        End Set
    End Property

    ''' <summary>
    ''' Also Long and 0 for a new column, like GroupIndex.
    ''' </summary>
    Private _SortIndex As Long
    Public Property SortIndex() As Long
        Get
            Return Me._SortIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("SortIndex", Me._SortIndex, value)
        End Set
    End Property

    Private _Width As Long
    Public Property Width() As Long
        Get
            Return Me._Width
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("Width", Me._Width, value)
        End Set
    End Property

    Private _Caption As String
    <Size(255)> _
    Public Property Caption() As String
        Get
            Return Me._Caption
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Caption", Me._Caption, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as the integer value of SummaryItemType.
    ''' </summary>
    Private _GroupFooterSummaryType As SummaryItemType
    Public Property GroupFooterSummaryType() As SummaryItemType
        Get
            Return Me._GroupFooterSummaryType
        End Get
        Set(ByVal value As SummaryItemType)
            SetPropertyValue("GroupFooterSummaryType", Me._GroupFooterSummaryType, value)
        End Set
    End Property

    ''' <summary>
    ''' A column Id separate from the view's Id; both are 255-character text.
    ''' </summary>
    Private _Id As String
    <Size(255)> _
    Public Property Id() As String
        Get
            Return Me._Id
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Id", Me._Id, value)
        End Set
    End Property

    ''' <summary>
    ''' Position number; nothing here keeps indexes unique or contiguous within a view.
    ''' </summary>
    Private _Index As Long
    Public Property Index() As Long
        Get
            Return Me._Index
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("Index", Me._Index, value)
        End Set
    End Property
End Class
