' Records one stock movement: the in-row or out-row it belongs to, the moved quantity, the free
' quantity before and after, an execution date, a move type and an index. The first save stamps
' the record with the time from GeneralFunction.GetSQLTime and the current user, and later saves
' leave those stamps alone. The move type also chooses a list icon. Records cannot be created from
' the UI and do not appear in navigation. Deleting one removes the row outright instead of marking
' it soft-deleted.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo.Metadata
Imports DevExpress.ExpressApp.Utils
Imports System.Drawing

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), DeferredDeletion(False)>
Public Class StorageMoveEvents
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Only a new object gets the stamps, so edits keep the original creation time and user.
        If Session.IsNewObject(Me) Then 'Object pri kazdem Create
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is loaded by its key into this object's Session, because an XPO
            ' reference must belong to the same session as the object that holds it.
            Me.UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If

    End Sub
    ''' <summary>
    ''' StorageComputed.StorageMoveEvents finds events only through this reference, matched on its
    ''' Storage and Products.
    ''' </summary>
    Private _StorageInRows As StorageInRows
    Public Property StorageInRows() As StorageInRows
        Get
            Return _StorageInRows
        End Get
        Set(ByVal value As StorageInRows)
            SetPropertyValue(Of StorageInRows)("StorageInRows", _StorageInRows, value)
        End Set
    End Property

    Private _StorageOutRows As StorageOutRows
    Public Property StorageOutRows() As StorageOutRows
        Get
            Return _StorageOutRows
        End Get
        Set(ByVal value As StorageOutRows)
            SetPropertyValue(Of StorageOutRows)("StorageOutRows", _StorageOutRows, value)
        End Set
    End Property

    Private _QTT As Double
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)
        End Set
    End Property

    ''' <summary>
    ''' Both free-quantity snapshots come from the caller; this class only stores them and derives
    ''' nothing from QTT.
    ''' </summary>
    Private _QTT_Free_Before As Double
    Public Property QTT_Free_Before() As Double
        Get
            Return _QTT_Free_Before
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT_Free_Before", _QTT_Free_Before, value)
        End Set
    End Property

    Private _QTT_Free_After As Double
    Public Property QTT_Free_After() As Double
        Get
            Return _QTT_Free_After
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT_Free_After", _QTT_Free_After, value)
        End Set
    End Property

    Private _ExecutionDate As Date
    Public Property ExecutionDate() As Date
        Get
            Return _ExecutionDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("ExecutionDate", _ExecutionDate, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _MoveEventsType As eMoveEventsType
    Public Property MoveEventsType() As eMoveEventsType
        Get
            Return _MoveEventsType
        End Get
        Set(ByVal value As eMoveEventsType)
            SetPropertyValue(Of eMoveEventsType)("MoveEventsType", _MoveEventsType, value)
        End Set
    End Property

    Private _FullIndex As Long
    Public Property FullIndex() As Long
        Get
            Return _FullIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("FullIndex", _FullIndex, value)
        End Set
    End Property
    ''' <summary>
    ''' Hidden in the detail view and fetched from ImageLoader on every read; a move type not listed
    ''' below yields Nothing, so the cell stays empty.
    ''' </summary>
    <VisibleInDetailView(False)>
    Public ReadOnly Property Image1 As Image
        Get
            ' In-moves and out-moves use mirrored icons: a down arrow versus an up arrow for
            ' final, right versus left for back to edit, and a next box versus a previous box for
            ' storno.
            Select Case MoveEventsType
                Case eMoveEventsType.StorageInFinal
                    Return ImageLoader.Instance.GetImageInfo("arrow_down_blue").Image
                Case eMoveEventsType.StorageInBackToEdit
                    Return ImageLoader.Instance.GetImageInfo("arrow_right_blue").Image
                Case eMoveEventsType.StorageInStorno
                    Return ImageLoader.Instance.GetImageInfo("box_next").Image

                Case eMoveEventsType.StorageOutFinal
                    Return ImageLoader.Instance.GetImageInfo("arrow_up_green").Image
                Case eMoveEventsType.StorageOutBackToEdit
                    Return ImageLoader.Instance.GetImageInfo("arrow_left_blue").Image
                Case eMoveEventsType.StorageOutStorno
                    Return ImageLoader.Instance.GetImageInfo("box_previous").Image

                Case Else
                    Return Nothing
            End Select
        End Get
    End Property
End Class
