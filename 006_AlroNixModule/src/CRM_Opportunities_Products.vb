' One product line under an opportunity. It points to its CRM_Opportunities parent through a named
' association and to a Products item through a plain reference, and it carries two free-text
' grouping fields. Setting CRM_Opportunities through SetPropertyValue also updates the parent's
' side of the association.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' The class is hidden from the navigation menu and the New action.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class CRM_Opportunities_Products
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' XPO pairs this reference with the other end by the association name, so renaming it on one
    ''' side only breaks the link.
    ''' </summary>
    <Association("CRM_Opportunities-CRM_Opportunities_Products", GetType(CRM_Opportunities))> _
    Public Property CRM_Opportunities() As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set(ByVal value As CRM_Opportunities)
            SetPropertyValue(Of CRM_Opportunities)("CRM_Opportunities", _CRM_Opportunities, value)
        End Set
    End Property

    Private _CRM_Opportunities As CRM_Opportunities

    ''' <summary>
    ''' RowGroup1 and RowGroup2 have no checks or defaults and start as Nothing.
    ''' </summary>
    Public Property RowGroup1() As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup1", _RowGroup1, value)
        End Set
    End Property

    Private _RowGroup1 As String

    Public Property RowGroup2() As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup2", _RowGroup2, value)
        End Set
    End Property

    Private _RowGroup2 As String

    ''' <summary>
    ''' Products is a plain reference with no association, so the product holds no collection of the
    ''' lines that point to it.
    ''' </summary>
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue(Of Products)("Products", _Products, value)
        End Set
    End Property

    Private _Products As Products
End Class
