' Persistent parameter record that ties a FixedAssetsGroup1 and an eFixedAssetsMoveType to a set
' of per-year FixedAssetsGLParametersYear rows, each of which names debit and credit accounts. A
' group owns many of these records and each record owns many year rows, through two named XPO
' associations.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class FixedAssetsGLParameters
    Inherits BaseObject

    Private _FixedAssetsGroup1 As FixedAssetsGroup1
    Private _FixedAssetsMoveType As eFixedAssetsMoveType

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' The association name must match the one on FixedAssetsGroup1.FixedAssetsGLParameters
    ''' exactly; assigning a group here also puts this record into that group's collection.
    ''' </summary>
    <Association("FixedAssetsGroup1-FixedAssetsGLParameters", GetType(FixedAssetsGroup1))> _
    Public Property FixedAssetsGroup1() As FixedAssetsGroup1
        Get
            Return _FixedAssetsGroup1
        End Get
        Set(ByVal value As FixedAssetsGroup1)
            SetPropertyValue(Of FixedAssetsGroup1)("FixedAssetsGroup1", _FixedAssetsGroup1, value)
        End Set
    End Property

    Public Property FixedAssetsMoveType() As eFixedAssetsMoveType
        Get
            Return _FixedAssetsMoveType
        End Get
        Set(ByVal value As eFixedAssetsMoveType)
            SetPropertyValue(Of eFixedAssetsMoveType)("FixedAssetsMoveType", _FixedAssetsMoveType, value)
        End Set
    End Property

    ''' <summary>
    ''' The name passed to GetCollection must equal this property's name for XPO to resolve the
    ''' association; the attribute's name pairs it with
    ''' FixedAssetsGLParametersYear.FixedAssetsGLParameters.
    ''' </summary>
    <Association("FixedAssetsGLParameters-FixedAssetsGLParametersYear", GetType(FixedAssetsGLParametersYear))> _
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public ReadOnly Property FixedAssetsGLParametersYear() As XPCollection(Of FixedAssetsGLParametersYear)
        Get
            Return GetCollection(Of FixedAssetsGLParametersYear)("FixedAssetsGLParametersYear")
        End Get
    End Property
End Class
