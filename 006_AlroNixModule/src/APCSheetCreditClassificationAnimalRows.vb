' Defines a persistent XPO row that belongs to one APCSheetHeader and holds a row index, a short
' name, a quantity and an estimated weight. Every property is backed by a private field and
' written through SetPropertyValue. XPO therefore tracks each change and raises property-changed
' notifications before the object is saved with its session.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering

''' <summary>
''' The class appears in the default UI, but NavigationItem(False) and CreatableItem(False) keep it
''' out of the navigation bar and the New menu, so rows are reached through their header.
''' </summary>
<DefaultClassOptions>
<NavigationItem(False)><CreatableItem(False)>
Public Class APCSheetCreditClassificationAnimalRows
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'Place here your initialization code.
    End Sub


    ''' <summary>
    ''' XPO pairs this end with the header's collection through the matching association name, so
    ''' renaming it on one side alone breaks the one-to-many link.
    ''' </summary>
    <Association("APCSheetHeader-APCSheetCreditClassificationAnimalRows", GetType(APCSheetHeader)), VisibleInListView(False)>
    Public Property APCSheetHeader() As APCSheetHeader
        Get
            Return _APCSheetHeader
        End Get
        Set(ByVal Value As APCSheetHeader)
            SetPropertyValue("APCSheetHeader", _APCSheetHeader, Value)
        End Set
    End Property
    Private _APCSheetHeader As APCSheetHeader
    Public Property RowIndex As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal Value As Long)
            SetPropertyValue("RowIndex", _RowIndex, Value)
        End Set
    End Property
    Private _RowIndex As Long
    ''' <summary>
    ''' Size(255) sets the database column length for the short name.
    ''' </summary>
    <Size(255)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("ShortName", _ShortName, Value)
        End Set
    End Property
    Private _ShortName As String
    Public Property QTT As Long
        Get
            Return _QTT
        End Get
        Set(ByVal Value As Long)
            SetPropertyValue("QTT", _QTT, Value)
        End Set
    End Property
    Private _QTT As Long
    Public Property EstimatedWeight As Double
        Get
            Return _EstimatedWeight
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue("EstimatedWeight", _EstimatedWeight, Value)
        End Set
    End Property
    Private _EstimatedWeight As Double
End Class
