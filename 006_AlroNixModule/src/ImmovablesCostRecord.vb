' Defines a stored cost record linked to one Immovables object and one ImmovablesCostRecordGroup.
' It holds a short name, a SID, an eSIDChild value and an unlimited-length description text. It is
' listed in navigation under RealEstateStocks. Every setter goes through SetPropertyValue, so the
' session tracks each change. A one-to-many association exposes the record's
' ImmovablesCostRecordEvents as a collection.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions()>
<NavigationItem("RealEstateStocks")>
Public Class ImmovablesCostRecord
    Inherits BaseObject

    ''' <summary>
    ''' XPO builds and loads objects through this session constructor, which binds the object to
    ''' that session.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    Private _Immovables As Immovables
    Public Property Immovables() As Immovables
        Get
            Return _Immovables
        End Get
        Set(ByVal value As Immovables)
            ' SetPropertyValue writes the backing field and raises the change notice that marks
            ' the object as modified; assigning the field directly would skip that.
            SetPropertyValue(Of Immovables)("Immovables", _Immovables, value)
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
    Private _SID As String
    Public Property SID() As String
        Get
            Return _SID
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SID", _SID, value)
        End Set
    End Property
    Private _SIDChild As eSIDChild
    Public Property SIDChild() As eSIDChild
        Get
            Return _SIDChild
        End Get
        Set(ByVal value As eSIDChild)
            SetPropertyValue(Of eSIDChild)("SIDChild", _SIDChild, value)
        End Set
    End Property
    Private _Description_ContactRows As String
    ''' <summary>
    ''' An unlimited size maps the column to an unbounded text type instead of the default string
    ''' length.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property Description_ContactRows() As String
        Get
            Return _Description_ContactRows
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description_ContactRows", _Description_ContactRows, value)
        End Set
    End Property

    Private _ImmovablesCostRecordGroup As ImmovablesCostRecordGroup
    Public Property ImmovablesCostRecordGroup() As ImmovablesCostRecordGroup
        Get
            Return _ImmovablesCostRecordGroup
        End Get
        Set(ByVal value As ImmovablesCostRecordGroup)
            SetPropertyValue(Of ImmovablesCostRecordGroup)("ImmovablesCostRecordGroup", _ImmovablesCostRecordGroup, value)
        End Set
    End Property


    ''' <summary>
    ''' XPO pairs the two ends by this association name, so it must match the name on the
    ''' ImmovablesCostRecordEvents side; the collection is hidden in list views.
    ''' </summary>
    <Association("ImmovablesCostRecord-ImmovablesCostRecordEvents", GetType(ImmovablesCostRecordEvents))>
    <VisibleInListView(False)>
    Public ReadOnly Property ImmovablesCostRecordEvents() As XPCollection(Of ImmovablesCostRecordEvents)
        Get
            ' GetCollection returns the association's collection for this record; XPO builds it on
            ' first access.
            Return GetCollection(Of ImmovablesCostRecordEvents)("ImmovablesCostRecordEvents")
        End Get
    End Property

End Class
