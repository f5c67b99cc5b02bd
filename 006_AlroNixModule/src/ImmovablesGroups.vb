Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

''' <summary>
''' A group of units, such as a building, that owns its stairways and floors. Its UniqueTag is the
''' root name of the office hierarchy.
''' </summary>
<DefaultClassOptions, NavigationItem("RealEstateStocks")> _
Public Class ImmovablesGroups
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub

    Dim _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Dim _Address As Address
    Public Property Address() As Address
        Get
            Return _Address
        End Get
        Set(value As Address)
            SetPropertyValue("Address", _Address, value)
        End Set
    End Property

    Dim _JobNumberObjects As JobNumberObjects
    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(value As JobNumberObjects)
            SetPropertyValue("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property

    Dim _UniqueTag As String
    ''' <summary>
    ''' Required on save. Changing it later does not rename existing hierarchy nodes; offices saved
    ''' afterwards get a new root under the new tag.
    ''' </summary>
    <RuleRequiredField("ImmovablesGroups-UniqueTag", DefaultContexts.Save)> _
    Public Property UniqueTag() As String
        Get
            Return _UniqueTag
        End Get
        Set(value As String)
            SetPropertyValue("UniqueTag", _UniqueTag, value)
        End Set
    End Property

    <VisibleInListView(False)> _
    <Association("ImmovablesGroups-DocumentAttachments", GetType(DocumentAttachments))> _
    Public ReadOnly Property DocumentAttachments() As XPCollection(Of DocumentAttachments)
        Get
            Return GetCollection(Of DocumentAttachments)("DocumentAttachments")
        End Get
    End Property

    ''' <summary>
    ''' The Stairways and Floors classes must declare associations with the same names so that XPO
    ''' can pair these collections.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("ImmovablesGroups-Stairways", GetType(Stairways))> _
    Public ReadOnly Property Stairways() As XPCollection(Of Stairways)
        Get
            Return GetCollection(Of Stairways)("Stairways")
        End Get
    End Property

    <VisibleInListView(False)> _
    <Association("ImmovablesGroups-Floors", GetType(Floors))> _
    Public ReadOnly Property Floors() As XPCollection(Of Floors)
        Get
            Return GetCollection(Of Floors)("Floors")
        End Get
    End Property

End Class
