' A non-persistent pop-up object that holds the settings of one chart column while it is edited.
' These are a caption, an identifier, visibility, position, width, and whether the column groups
' rows and at which group index. The values live only as long as the object, and no logic here
' links them to each other. Any code that applies them to a column must read them from this
' object.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Model
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.Data
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json.Converters
Imports Newtonsoft.Json
Imports System.Xml.Serialization
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Win.Editors

<DefaultClassOptionsAttribute()> _
<NavigationItemAttribute(False)> _
<CreatableItemAttribute(False)> _
<NonPersistentAttribute()> _
Public Class ProductsGant_SetGantItemColumn_PopUp
    Inherits BaseObject

    ''' <summary>
    ''' XPO needs this session constructor even for non-persistent objects, which are created inside
    ''' a session but never stored.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _ColumnCaption As String
    Public Property ColumnCaption() As String
        Get
            Return _ColumnCaption
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ColumnCaption", _ColumnCaption, value)
        End Set
    End Property


    ''' <summary>
    ''' IsGroupColumn and GroupIndex are set independently. Nothing here clears GroupIndex when
    ''' grouping is off, and both start at their defaults of False and 0.
    ''' </summary>
    Private _IsGroupColumn As Boolean
    Public Property IsGroupColumn() As Boolean
        Get
            Return _IsGroupColumn
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsGroupColumn", _IsGroupColumn, value)
        End Set
    End Property


    Private _GroupIndex As Long
    Public Property GroupIndex() As Long
        Get
            Return _GroupIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("GroupIndex", _GroupIndex, value)
        End Set
    End Property


    Private _IsVisable As Boolean
    Public Property IsVisable() As Boolean
        Get
            Return _IsVisable
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsVisable", _IsVisable, value)
        End Set
    End Property


    ''' <summary>
    ''' Index and Width are plain Long values with no range check, so 0 and negative numbers are
    ''' accepted. A new object starts with both at 0.
    ''' </summary>
    Private _Index As Long
    Public Property Index() As Long
        Get
            Return _Index
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("Index", _Index, value)
        End Set
    End Property


    Private _Width As Long
    Public Property Width() As Long
        Get
            Return _Width
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("Width", _Width, value)
        End Set
    End Property


    ''' <summary>
    ''' ColumnID is a free string that nothing here checks for uniqueness or for being empty.
    ''' </summary>
    Private _ColumnID As String
    Public Property ColumnID() As String
        Get
            Return _ColumnID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ColumnID", _ColumnID, value)
        End Set
    End Property


End Class
