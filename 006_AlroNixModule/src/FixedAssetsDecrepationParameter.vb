' Persistent XPO business object that records one parameter set: a short name, a free-length
' description, a percentage value and two enum classifiers of type eFixedAssetsPeriod and
' eFixedAssetsSpecies. It is kept out of the navigation menu and out of the New-object menu, so
' users reach it only through other views or through code. Every setter goes through
' SetPropertyValue, so XPO tracks the change and raises property notifications.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class FixedAssetsDecrepationParameter
    Inherits BaseObject

    Private _ShortName As String
    Private _Description As String
    ''' <summary>
    ''' Stored as given; nothing here limits the value to 0–100 or to any other range.
    ''' </summary>
    Private _DecrepationPercent As Double
    Private _FixedAssetsPeriod As eFixedAssetsPeriod
    Private _FixedAssetsSpecies As eFixedAssetsSpecies

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    ''' <summary>
    ''' Size(-1) maps the column to unlimited-length text instead of the default fixed string
    ''' length.
    ''' </summary>
    <Size(-1)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    Public Property DecrepationPercent() As Double
        Get
            Return _DecrepationPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("DecrepationPercent", _DecrepationPercent, value)
        End Set
    End Property

    Public Property FixedAssetsPeriod() As eFixedAssetsPeriod
        Get
            Return _FixedAssetsPeriod
        End Get
        Set(ByVal value As eFixedAssetsPeriod)
            SetPropertyValue(Of eFixedAssetsPeriod)("FixedAssetsPeriod", _FixedAssetsPeriod, value)
        End Set
    End Property

    Public Property FixedAssetsSpecies() As eFixedAssetsSpecies
        Get
            Return _FixedAssetsSpecies
        End Get
        Set(ByVal value As eFixedAssetsSpecies)
            SetPropertyValue(Of eFixedAssetsSpecies)("FixedAssetsSpecies", _FixedAssetsSpecies, value)
        End Set
    End Property
End Class
