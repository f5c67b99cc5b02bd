Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Editors

''' <summary>
''' Written for the build from its callers (ViewFilterContainerVC and the Windows module's
''' ShowFilterDialogController): the filter prompt shown before a list view. It holds the list's
''' object type, the list view Id and the criteria being edited, and lists the filters saved for
''' that list view (ViewFilterContainerSaved). It is never stored.
''' </summary>
<NonPersistent()> _
Public Class ViewFilterContainer
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _ObjectTypeName As String
    <Browsable(False)> _
    Public Property ObjectTypeName() As String
        Get
            Return _ObjectTypeName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ObjectTypeName", _ObjectTypeName, value)
        End Set
    End Property

    ''' <summary>Setting the type clears Criteria: criteria text only makes sense for its own type.</summary>
    <Browsable(False)> _
    Public Property ObjectType() As Type
        Get
            If ObjectTypeName Is Nothing Then Return Nothing
            Return XafTypesInfo.Instance.FindTypeInfo(ObjectTypeName).Type
        End Get
        Set(ByVal value As Type)
            ObjectTypeName = If(value Is Nothing, Nothing, value.FullName)
            Criteria = String.Empty
        End Set
    End Property

    Private _ViewID As String
    <Browsable(False)> _
    Public Property ViewID() As String
        Get
            Return _ViewID
        End Get
        Set(ByVal value As String)
            If SetPropertyValue("ViewID", _ViewID, value) Then _ViewFilterContainerSaved = Nothing
        End Set
    End Property

    Private _Criteria As String
    <CriteriaOptions("ObjectType"), Size(SizeAttribute.Unlimited)> _
    Public Property Criteria() As String
        Get
            Return _Criteria
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Criteria", _Criteria, value)
        End Set
    End Property

    Private _ViewFilterContainerSaved As XPCollection(Of ViewFilterContainerSaved)
    ''' <summary>The filters saved for this list view.</summary>
    Public ReadOnly Property ViewFilterContainerSaved() As XPCollection(Of ViewFilterContainerSaved)
        Get
            If _ViewFilterContainerSaved Is Nothing Then
                _ViewFilterContainerSaved = New XPCollection(Of ViewFilterContainerSaved)(Session, CriteriaOperator.Parse("ViewID = ?", ViewID))
            End If
            Return _ViewFilterContainerSaved
        End Get
    End Property
End Class
