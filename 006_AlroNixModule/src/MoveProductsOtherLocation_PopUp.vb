' Non-persistent popup for moving products between locations in one storage. It holds the source
' location, the chosen target and a criteria string that drives the StorageComputedLocations list.
' AfterConstruction sets the criteria to the sentinel "1=2", so the list stays empty until code
' assigns a real filter.
Imports System.ComponentModel

Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
<DefaultClassOptions()>
<NonPersistent()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class MoveProductsOtherLocation_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

        ' "1=2" works as a sentinel as well as an always-false filter: the collection getter
        ' checks for this exact text and returns Nothing instead of querying.
        Criteria = "1=2"
    End Sub

    Private _StorageLocation As StorageLocation
    <Browsable(False)>
    Public Property StorageLocation() As StorageLocation
        Get
            Return _StorageLocation
        End Get
        Set(value As StorageLocation)
            SetPropertyValue(Of StorageLocation)("StorageLocation", _StorageLocation, value)
        End Set
    End Property

    Private _NewStorageLocation As StorageLocation
    <DataSourceCriteriaAttribute("Storage='@This.StorageLocation.Storage'")>
    Public Property NewStorageLocation() As StorageLocation
        Get
            Return _NewStorageLocation
        End Get
        Set(value As StorageLocation)
            SetPropertyValue(Of StorageLocation)("NewStorageLocation", _NewStorageLocation, value)
        End Set
    End Property
    Private _Criteria As String
    Public Property Criteria() As String
        Get
            Return _Criteria
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Criteria", _Criteria, value)
        End Set
    End Property
    Public ReadOnly Property StorageComputedLocations As XPCollection(Of StorageComputedLocations)
        Get
            ' This is a plain string comparison, so an equivalent criterion spelled another way,
            ' such as "2=1", is still parsed and sent as a query.
            If Me.Criteria <> "1=2" Then
                ' Each read builds a new collection from the current Criteria with an empty sort
                ' list, so the result follows any later change to Criteria and applies no
                ' ordering.
                Return New XPCollection(Of StorageComputedLocations)(Me.Session, CriteriaOperator.Parse(Me.Criteria), New SortProperty() {})
            Else
                Return Nothing
            End If
        End Get
    End Property
End Class
