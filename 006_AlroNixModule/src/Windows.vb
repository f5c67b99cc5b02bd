' Declares XPO business classes. Two non-persistent parameter objects carry values that are never
' stored: a copy flag with a workflow system, and an export class choice with an open-after-export
' flag that defaults to True. Three persistent types follow: question in-progress states with a
' unique short name and an unlimited description, support roles, and a link pairing a user with a
' support role. Every property writes through SetPropertyValue, so XPO tracks the change and
' raises property-changed notifications.
Option Explicit On
Imports System
Imports System.Windows.Forms
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel
Imports System.Drawing

Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base

Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors

Imports DevExpress.XtraRichEdit

Imports DevExpress.Persistent.Validation

Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports rtf = System.Windows.Forms

''' <summary>
''' NonPersistent keeps instances in memory only, while CreatableItem(False) and
''' NavigationItem(False) keep them out of the new-object menu and the navigation.
''' </summary>
<DefaultClassOptions()> _
<CreatableItem(False)> _
<NonPersistent()> _
<NavigationItem(False)> _
Public Class CopyWorkflowSystem_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _NeedToCopy As Boolean
    Public Property NeedToCopy() As Boolean
        Get
            Return _NeedToCopy
        End Get
        Set(ByVal value As Boolean)
            ' Writing the field directly instead would skip XPO change tracking and change
            ' notification.
            SetPropertyValue("NeedToCopy", _NeedToCopy, value)
        End Set
    End Property

    Private _WorkflowSystem As WorkflowSystem
    Public Property WorkflowSystem() As WorkflowSystem
        Get
            Return _WorkflowSystem
        End Get
        Set(ByVal value As WorkflowSystem)
            SetPropertyValue("WorkflowSystem", _WorkflowSystem, value)
        End Set
    End Property

    ''' <summary>
    ''' No defaults are set here, so NeedToCopy starts False and WorkflowSystem starts Nothing.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub
End Class

<DefaultClassOptions()> _
<CreatableItem(False)> _
<NonPersistent()> _
<NavigationItem(False)> _
Public Class ExportOids_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Until set, this holds the enum member whose value is 0.
    ''' </summary>
    Private _ExportOidClass As eExportOidClass
    Public Property ExportOidClass() As eExportOidClass
        Get
            Return _ExportOidClass
        End Get
        Set(ByVal value As eExportOidClass)
            SetPropertyValue("ExportOidClass", _ExportOidClass, value)
        End Set
    End Property

    Private _OpenFileAfterExport As Boolean
    Public Property OpenFileAfterExport() As Boolean
        Get
            Return _OpenFileAfterExport
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("OpenFileAfterExport", _OpenFileAfterExport, value)
        End Set
    End Property

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Set through the property so the default raises a change notification; AfterConstruction
        ' runs for newly created objects, not for objects loaded from the database.
        OpenFileAfterExport = True
    End Sub
End Class


<DefaultClassOptions(), _
 NavigationItem(False), _
 CreatableItem(False)> _
Public Class QuestionInProgressState
    Inherits BaseObject
    Private _ShortName As String
    Private _Description As String
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Validated in the Save context: saving a second state with a ShortName already in use fails
    ''' validation.
    ''' </summary>
    <RuleUniqueValue("QuestionInProgressState-ShortName", DefaultContexts.Save)> _
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    ''' <summary>
    ''' Size(-1) maps to an unlimited-length column instead of XPO's default string size of 100
    ''' characters.
    ''' </summary>
    <DevExpress.Xpo.Size(-1)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property


End Class

<DefaultClassOptions(), _
NavigationItem(False), _
CreatableItem(False)> _
Public Class SupportRoles
    Inherits BaseObject
    'Fields
    Private _ShortName As String

    'Constructors

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    'Properties
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    'Methods
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


End Class


''' <summary>
''' Each row links one User to one SupportRoles entry, so a user with several roles needs several
''' rows. No uniqueness rule is declared, so the same pair can be saved more than once.
''' </summary>
<DefaultClassOptions(), _
NavigationItem(False), _
CreatableItem(False)> _
Public Class SupportUserRoles
    Inherits BaseObject
    'Fields
    Private _SupportRoles As SupportRoles
    Private _User As User
    'Constructors

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    'Properties
    Public Property SupportRoles() As SupportRoles
        Get
            Return _SupportRoles
        End Get
        Set(ByVal value As SupportRoles)
            SetPropertyValue("SupportRoles", _SupportRoles, value)
        End Set
    End Property
    Public Property User() As User
        Get
            Return _User
        End Get
        Set(ByVal value As User)
            SetPropertyValue("User", _User, value)
        End Set
    End Property

    'Methods
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


End Class
