' Stores one settings record that ties a CustomersFrom entry, a WorkflowSystem and a
' NumberGenerator together under a short name, with an IsDefault flag. Every property is a plain
' stored reference or value written through SetPropertyValue, so change notification fires only
' when a value actually differs. The class computes and checks nothing; AfterConstruction leaves
' all values at their defaults.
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
''' The class is kept out of the navigation menu and the New action.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class CRM_Opportunities_Parameters
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' The CustomersFrom reference must be an object from this record's own session, as XPO
    ''' requires for any persistent reference.
    ''' </summary>
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _WorkflowSystem As WorkflowSystem
    Public Property WorkflowSystem() As WorkflowSystem
        Get
            Return _WorkflowSystem
        End Get
        Set(ByVal value As WorkflowSystem)
            SetPropertyValue(Of WorkflowSystem)("WorkflowSystem", _WorkflowSystem, value)
        End Set
    End Property

    Private _NumberGenerator As NumberGenerator
    Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property

    ''' <summary>
    ''' IsDefault is a plain Boolean that starts False. This class does nothing to keep it unique
    ''' across records.
    ''' </summary>
    Private _IsDefault As Boolean
    Public Property IsDefault() As Boolean
        Get
            Return _IsDefault
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsDefault", _IsDefault, value)
        End Set
    End Property

End Class
