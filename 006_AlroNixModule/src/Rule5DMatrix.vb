' Stores, per named rule set, a Visible flag and a Require flag for each of five cost dimensions,
' and couples each pair through the property setters. Every setter first stores its value through
' SetPropertyValue and only then may set the partner property of the same dimension. The partner
' call never starts a further cascade, because it always passes the one value that the partner's
' own setter ignores. Both coupling steps are skipped while the session is loading or saving
' objects. New objects get their starting flags in AfterConstruction.
Imports Microsoft.VisualBasic


Imports System

Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Layout


''' <summary>
''' For each of five cost dimensions, holds a Visible flag and a Require flag. During user edits the
''' setters keep one rule: Require implies Visible. Turning Require on forces Visible on, and
''' turning Visible off clears Require.
''' </summary>
<DefaultClassOptions, NavigationItem("FinancialStock"), CreatableItem(False)> Public Class Rule5DMatrix
    Inherits DevExpress.Persistent.BaseImpl.BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' The IsNewObject check limits these defaults to objects that the session has not yet stored.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' A new matrix starts with all five dimensions visible and none required.
        If Me.Session.IsNewObject(Me) Then
            ' Setting Visible to True runs the setters but causes no coupling, because only a
            ' False value reaches Require, so every Require flag keeps its Boolean default of
            ' False.
            Me.VisibleControlling = True
            Me.VisibleCostHolder = True
            Me.VisibleCostPlace = True
            Me.VisibleJobNumberObjects = True
            Me.VisibleUniqueObjects = True
        End If
    End Sub

    ''' <summary>
    ''' Free-text label for the rule set; it takes no part in the flag coupling.
    ''' </summary>
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property


    ''' <summary>
    ''' During object loading or saving the coupling is skipped, so stored flag pairs are taken as
    ''' they are.
    ''' </summary>
    Public Property RequireUniqueObjects As Boolean
        Get
            Return _RequireUniqueObjects
        End Get
        Set(ByVal value As Boolean)
            ' Storing first and coupling second means the Require change is raised before the
            ' Visible change. Example: Visible False, Require False; setting Require True stores
            ' True and then sets Visible True, and that setter stops there because its value is
            ' not False.
            SetPropertyValue("RequireUniqueObjects", _RequireUniqueObjects, value)
            ' Only turning Require on touches Visible. Turning it off leaves visibility unchanged.
            If value Then
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                    Me.VisibleUniqueObjects = True
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same store-then-couple pattern as RequireUniqueObjects, here forcing VisibleJobNumberObjects
    ''' on.
    ''' </summary>
    Public Property RequireJobNumberObjects As Boolean
        Get
            Return _RequireJobNumberObjects
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("RequireJobNumberObjects", _RequireJobNumberObjects, value)
            If value Then
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                    Me.VisibleJobNumberObjects = True
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern for the controlling dimension: a True value forces VisibleControlling on
    ''' outside loading and saving.
    ''' </summary>
    Public Property RequireControlling As Boolean
        Get
            Return _RequireControlling
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("RequireControlling", _RequireControlling, value)
            If value Then
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                    Me.VisibleControlling = True
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern for the cost holder dimension, coupled to VisibleCostHolder.
    ''' </summary>
    Public Property RequireCostHolder As Boolean
        Get
            Return _RequireCostHolder
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("RequireCostHolder", _RequireCostHolder, value)
            If value Then
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                    Me.VisibleCostHolder = True
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern for the cost place dimension, coupled to VisibleCostPlace.
    ''' </summary>
    Public Property RequireCostPlace As Boolean
        Get
            Return _RequireCostPlace
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("RequireCostPlace", _RequireCostPlace, value)
            If value Then
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                    Me.VisibleCostPlace = True
                End If
            End If
        End Set
    End Property

    Public Property VisibleUniqueObjects As Boolean
        Get
            Return _VisibleUniqueObjects
        End Get
        Set(ByVal value As Boolean)
            ' Example: Visible True, Require True; setting Visible False stores False and then
            ' sets Require False, and RequireUniqueObjects goes no further because only True
            ' reaches its coupling. Both flags end False.
            SetPropertyValue("VisibleUniqueObjects", _VisibleUniqueObjects, value)
            ' Only turning Visible off touches Require. The nested Require = False does not set
            ' Visible again, so the two setters cannot recurse.
            If Not value Then
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                    RequireUniqueObjects = False
                End If
            End If
        End Set
    End Property
    Public Property VisibleJobNumberObjects As Boolean
        Get
            Return _VisibleJobNumberObjects
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("VisibleJobNumberObjects", _VisibleJobNumberObjects, value)
            ' A False value clears RequireJobNumberObjects, unless the session is loading or
            ' saving.
            If Not value Then
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                    RequireJobNumberObjects = False
                End If
            End If
        End Set
    End Property
    Public Property VisibleControlling As Boolean
        Get
            Return _VisibleControlling
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("VisibleControlling", _VisibleControlling, value)
            ' A False value clears RequireControlling in the same way; a True value leaves Require
            ' unchanged.
            If Not value Then
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                    RequireControlling = False
                End If
            End If
        End Set
    End Property
    Public Property VisibleCostHolder As Boolean
        Get
            Return _VisibleCostHolder
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("VisibleCostHolder", _VisibleCostHolder, value)
            ' A False value clears RequireCostHolder outside loading and saving.
            If Not value Then
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                    RequireCostHolder = False
                End If
            End If
        End Set
    End Property
    Public Property VisibleCostPlace As Boolean
        Get
            Return _VisibleCostPlace
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("VisibleCostPlace", _VisibleCostPlace, value)
            ' A False value clears RequireCostPlace outside loading and saving.
            If Not value Then
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                    RequireCostPlace = False
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Backing fields for the Require flags; each is written only through SetPropertyValue in its
    ''' setter, so the change notification is raised before any coupling runs.
    ''' </summary>
    Private _RequireUniqueObjects As Boolean
    Private _RequireJobNumberObjects As Boolean
    Private _RequireControlling As Boolean
    Private _RequireCostHolder As Boolean
    Private _RequireCostPlace As Boolean
    Private _ShortName As String

    ''' <summary>
    ''' Backing fields for the Visible flags, written the same way; AfterConstruction sets all five
    ''' to True on a new object.
    ''' </summary>
    Private _VisibleUniqueObjects As Boolean
    Private _VisibleJobNumberObjects As Boolean
    Private _VisibleControlling As Boolean
    Private _VisibleCostHolder As Boolean
    Private _VisibleCostPlace As Boolean
End Class
