Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' This type is hidden from navigation and the New menu, so its rows are reached and created only
''' through the opportunity they belong to.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class CRM_Opportunities_Services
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
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    Private _CRM_Opportunities As CRM_Opportunities
    ''' <summary>
    ''' This is one end of a named association. Setting it adds this row to the matching collection
    ''' on CRM_Opportunities, and the name must be the same on both sides.
    ''' </summary>
    <Association("CRM_Opportunities-CRM_Opportunities_Services", GetType(CRM_Opportunities))> _
    Public Property CRM_Opportunities() As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set(ByVal value As CRM_Opportunities)
            SetPropertyValue("CRM_Opportunities", _CRM_Opportunities, value)
        End Set
    End Property

    Private _RowGroup1 As String
    ''' <summary>
    ''' RowGroup1 and RowGroup2 are free text with no validation, and Services may also be left
    ''' empty.
    ''' </summary>
    Public Property RowGroup1() As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RowGroup1", _RowGroup1, value)
        End Set
    End Property

    Private _RowGroup2 As String
    Public Property RowGroup2() As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RowGroup2", _RowGroup2, value)
        End Set
    End Property

    Private _Services As Services
    Public Property Services() As Services
        Get
            Return _Services
        End Get
        Set(ByVal value As Services)
            SetPropertyValue("Services", _Services, value)
        End Set
    End Property
End Class
