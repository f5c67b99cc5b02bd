' Defines persistent XPO business objects for liquid-asset balances. A balance header owns balance
' rows. A return header owns return rows and per-denomination count rows. When the user picks
' another asset, the return header's LiquidAssets setter rebuilds the denomination rows, seeding a
' fixed note and coin list for HUF, EUR and CHF. RecalculateBallance builds an opening balance
' from posted GL rows dated before DateFrom, then adds the totals of each return row's GLCassa to
' get the closing balance. Creation time and user are stamped in OnSaving on the first save only,
' so they stay empty until the return header is first committed.
#Region " Imports "
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports System.Drawing
Imports System.Windows.Forms
#End Region

#Region " Class(LiquidAssetsBallanceRows) "
''' <summary>
''' One balance line under a LiquidAssetsBallanceHeader, holding a HUF amount and a DEV amount for a
''' CustomersFrom and LiquidAssets pair. CreatableItem(False) and NavigationItem(False) mean the UI
''' offers no New-menu entry or navigation item for it, and DeferredDeletion(False) makes a delete
''' remove the record rather than mark it.
''' </summary>
<DevExpress.Persistent.Base.DefaultClassOptionsAttribute(), _
    DevExpress.Persistent.Base.NavigationItemAttribute(False), _
    DevExpress.Persistent.Base.CreatableItemAttribute(False), _
    DevExpress.Xpo.DeferredDeletionAttribute(False)> _
   Public Class LiquidAssetsBallanceRows
    Inherits BaseObject

#Region " Constructor "
    ''' <summary>
    ''' XPO creates and loads instances through this session constructor, and each instance belongs
    ''' to the session it was built with.
    ''' </summary>
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
#End Region

#Region " Properites "

    Private _LiquidAssetsBallanceHeader As LiquidAssetsBallanceHeader
    ''' <summary>
    ''' Child end of the one-to-many link. Setting it also adds this row to the header's
    ''' LiquidAssetsBallanceRows collection. The association name must match the one declared on the
    ''' header side, or XPO cannot pair the two ends.
    ''' </summary>
    <Association("LiquidAssetsBallanceHeader-LiquidAssetsBallanceRows", GetType(LiquidAssetsBallanceHeader))> _
    Public Property LiquidAssetsBallanceHeader() As LiquidAssetsBallanceHeader
        Get
            Return _LiquidAssetsBallanceHeader
        End Get
        Set(ByVal value As LiquidAssetsBallanceHeader)

            ' SetPropertyValue stores the value and raises the change notification that XPO uses
            ' to track modified objects and refresh bound views. Assigning the field directly
            ' would skip both.
            SetPropertyValue(Of LiquidAssetsBallanceHeader)("LiquidAssetsBallanceHeader", _LiquidAssetsBallanceHeader, value)

        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)

            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)

        End Set
    End Property

    Private _LiquidAssets As LiquidAssets
    Public Property LiquidAssets() As LiquidAssets
        Get
            Return _LiquidAssets
        End Get
        Set(ByVal value As LiquidAssets)

            SetPropertyValue(Of LiquidAssets)("LiquidAssets", _LiquidAssets, value)

        End Set
    End Property

    ''' <summary>
    ''' BallanceHUF and BallanceDEV are two independent stored amounts, and nothing in this class
    ''' keeps them consistent with each other.
    ''' </summary>
    Private _BallanceHUF As Double
    Public Property BallanceHUF() As Double
        Get
            Return _BallanceHUF
        End Get
        Set(ByVal value As Double)

            SetPropertyValue(Of Double)("BallanceHUF", _BallanceHUF, value)

        End Set
    End Property
    Private _BallanceDEV As Double
    Public Property BallanceDEV() As Double
        Get
            Return _BallanceDEV
        End Get
        Set(ByVal value As Double)

            SetPropertyValue(Of Double)("BallanceDEV", _BallanceDEV, value)

        End Set
    End Property

#End Region

End Class

#End Region

#Region " Class(LiquidAssetsBallanceHeader) "
''' <summary>
''' Groups balance rows under one execution timestamp. Like its rows, it has no New-menu entry or
''' navigation item, and it is deleted outright rather than marked.
''' </summary>
<DevExpress.Persistent.Base.DefaultClassOptionsAttribute(), _
    DevExpress.Persistent.Base.NavigationItemAttribute(False), _
    DevExpress.Persistent.Base.CreatableItemAttribute(False), _
    DevExpress.Xpo.DeferredDeletionAttribute(False)> _
Public Class LiquidAssetsBallanceHeader
    Inherits BaseObject

#Region " Constructor "
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' AfterConstruction runs only when a new object is created, not when one is loaded from the
    ''' database. An existing header therefore keeps its stored DateExecution, while a new one is
    ''' stamped with the value GeneralFunction.GetSQLTime returns for this session.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        DateExecution = GeneralFunction.GetSQLTime(Session)
    End Sub
#End Region

#Region " Properites "

    ''' <summary>
    ''' Unlike the return header's collections, this one carries no Aggregated attribute, so the
    ''' rows are not treated as parts of the header.
    ''' </summary>
    <Association("LiquidAssetsBallanceHeader-LiquidAssetsBallanceRows", GetType(LiquidAssetsBallanceRows)), VisibleInListView(False)> _
    Public ReadOnly Property LiquidAssetsBallanceRows() As XPCollection(Of LiquidAssetsBallanceRows)
        Get
            Return GetCollection(Of LiquidAssetsBallanceRows)("LiquidAssetsBallanceRows")
        End Get
    End Property


    Private _DateExecution As DateTime
    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)

            SetPropertyValue("DateExecution", _DateExecution, value)

        End Set
    End Property



#End Region
End Class
#End Region

#Region " Class(LiquidAssetsReturnHeader) "
''' <summary>
''' Header of a cash return over a period for one liquid asset. The Appearance rule hides the
''' BallanceFromDEV and BallanceToDEV view items whenever the chosen asset's currency short name is
''' HUF, so only the HUF balances show for such assets.
''' </summary>
<DevExpress.Persistent.Base.DefaultClassOptionsAttribute(), _
    DevExpress.Persistent.Base.NavigationItemAttribute(False), _
    DevExpress.Persistent.Base.CreatableItemAttribute(False), _
    DevExpress.Xpo.DeferredDeletionAttribute(False), _
    DevExpress.ExpressApp.ConditionalAppearance.Appearance( _
    "Hide DEV when HUF in ReturnHeade", DevExpress.ExpressApp.ConditionalAppearance.AppearanceItemType.ViewItem, _
    "LiquidAssets.CurrencyName.ShortName='HUF'", TargetItems:="BallanceFromDEV;BallanceToDEV", _
    Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)> _
Public Class LiquidAssetsReturnHeader
    Inherits BaseObject
#Region " Constructor "
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Stamps creation data once. IsNewObject is true only until the object is first committed, so
    ''' later saves leave ObjectCreated and UserCreated untouched.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current security user is fetched again by its key inside this header's own
            ' session, because XPO references must point to objects of the same session.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
        End If
    End Sub
#End Region

#Region " Properites "

    ''' <summary>
    ''' Aggregated makes the return rows parts of the header, so they are deleted together with it.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("LiquidAssetsReturnHeader-LiquidAssetsReturnRows", GetType(LiquidAssetsReturnRows)), _
     Aggregated()> _
    Public ReadOnly Property LiquidAssetsReturnRows() As XPCollection(Of LiquidAssetsReturnRows)
        Get
            Return GetCollection(Of LiquidAssetsReturnRows)("LiquidAssetsReturnRows")
        End Get
    End Property


    ''' <summary>
    ''' Read-only view of every GL row behind this return, gathered from each return row's GLCassa.
    ''' </summary>
    <VisibleInListView(False)> _
    Public ReadOnly Property LiquidAssetsReturnRowsGLRows() As XPCollection(Of GLRows)
        Get
            Dim resColl As XPCollection(Of GLRows)
            ' The criteria 1=2 matches no record, so the collection starts empty instead of
            ' loading every GLRows record. It then serves only as a container for the rows added
            ' below.
            resColl = New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse("1=2"))
            ' Rebuilt on every read. GLCassa is read directly, so every return row must have a
            ' GLCassa set when this is evaluated. Two return rows whose cassas hold 3 and 2 GL
            ' rows give a list of 5.
            For Each _LiquidAssetsReturnRows As LiquidAssetsReturnRows In LiquidAssetsReturnRows
                For Each _GLRows As GLRows In _LiquidAssetsReturnRows.GLCassa.GLRows
                    resColl.Add(_GLRows)
                Next
            Next
            Return resColl
        End Get
    End Property

    ''' <summary>
    ''' Aggregated like the return rows. Its contents are created and deleted by the LiquidAssets
    ''' setter rather than by the user.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("LiquidAssetsReturnHeader-LiquidAssetsReturnDenomination", GetType(LiquidAssetsReturnDenomination)), _
     Aggregated()> _
    Public ReadOnly Property LiquidAssetsReturnDenomination() As XPCollection(Of LiquidAssetsReturnDenomination)
        Get
            Return GetCollection(Of LiquidAssetsReturnDenomination)("LiquidAssetsReturnDenomination")
        End Get
    End Property

    Private _CustomersFrom As CustomersFrom
    <ImmediatePostData(True)> _
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _LiquidAssets As LiquidAssets
    ''' <summary>
    ''' The lookup offers only assets whose LiquidAssetsType is 0, 2 or 4 and whose CustomerFrom
    ''' equals this header's CustomersFrom. ImmediatePostData makes the setter run, and the
    ''' denomination rows rebuild, as soon as the user changes the asset.
    ''' </summary>
    <ImmediatePostData(True)> _
    <DataSourceCriteria("LiquidAssetsType in (0,2,4) AND CustomerFrom='@This.CustomersFrom'")> _
    Public Property LiquidAssets() As LiquidAssets
        Get
            Return _LiquidAssets
        End Get
        Set(ByVal value As LiquidAssets)
            SetPropertyValue(Of LiquidAssets)("LiquidAssets", _LiquidAssets, value)
            ' XPO also calls this setter while filling the object from the database, so the
            ' rebuild is skipped whenever the session is loading or saving objects. Without the
            ' guard, merely loading a header would delete its counted denominations.
            If Not (Session.IsObjectsLoading Or Session.IsObjectsSaving) Then
                ' Deletes every existing denomination row whatever the new value is. Choosing
                ' another asset, or clearing it, therefore discards counts already entered.
                Session.Delete(LiquidAssetsReturnDenomination)
                ' HUF gets twelve rows, Idx 0 to 11, from the 20 000 note down to the 5 coin, each
                ' with a text label and a count of zero.
                If value IsNot Nothing AndAlso value.CurrencyName.ShortName = "HUF" Then
                    ' Seeding happens only if the collection reports no rows after the delete, so
                    ' a currency block never adds to rows still listed there.
                    If LiquidAssetsReturnDenomination.Count = 0 Then
                        Dim obj As LiquidAssetsReturnDenomination
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 0
                        ' Assigning the header adds the new row to LiquidAssetsReturnDenomination
                        ' through the association, and that is what later Count checks see.
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "20 000"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 1
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "10 000"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 2
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "5 000"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 3
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "2 000"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 4
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "1 000"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 5
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "500"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 6
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "200"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 7
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "100"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 8
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "50"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 9
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "20"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 10
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "10"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 11
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "5"
                        obj.DenominationValue = 0
                    End If
                End If
                ' EUR gets fifteen rows, Idx 1 to 15, from the 500 note down to the 1 cent coin,
                ' all starting at zero.
                If value IsNot Nothing AndAlso value.CurrencyName.ShortName = "EUR" Then
                    If LiquidAssetsReturnDenomination.Count = 0 Then
                        Dim obj As LiquidAssetsReturnDenomination
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 1
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "500"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 2
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "200"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 3
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "100"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 4
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "50"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 5
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "20"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 6
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "10"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 7
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "5"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 8
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "2"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 9
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "1"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 10
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "50 cent"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 11
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "20 cent"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 12
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "10 cent"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 13
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "5 cent"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 14
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "2 cent"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 15
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "1 cent"
                        obj.DenominationValue = 0
                    End If
                End If
                ' CHF gets thirteen rows, numbered Idx 0 and then 2 to 13, from the 1000 note down
                ' to the 5 cent coin. Any other currency, or no asset at all, leaves the
                ' collection empty after the delete.
                If value IsNot Nothing AndAlso value.CurrencyName.ShortName = "CHF" Then
                    If LiquidAssetsReturnDenomination.Count = 0 Then
                        Dim obj As LiquidAssetsReturnDenomination
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 0
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "1000"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 2
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "200"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 3
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "100"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 4
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "50"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 5
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "20"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 6
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "10"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 7
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "5"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 8
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "2"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 9
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "1"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 10
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "50 cent"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 11
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "20 cent"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 12
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "10 cent"
                        obj.DenominationValue = 0
                        obj = New LiquidAssetsReturnDenomination(Session)
                        obj.Idx = 13
                        obj.LiquidAssetsReturnHeader = Me
                        obj.Denomination = "5 cent"
                        obj.DenominationValue = 0
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' DateFrom is the cut-off for RecalculateBallance. DateTo is stored but not read by the
    ''' calculation in this class.
    ''' </summary>
    Private _DateFrom As Date
    Public Property DateFrom() As Date
        Get
            Return _DateFrom
        End Get
        Set(ByVal value As Date)

            SetPropertyValue("DateFrom", _DateFrom, value)

        End Set
    End Property
    Private _DateTo As Date
    Public Property DateTo() As Date
        Get
            Return _DateTo
        End Get
        Set(ByVal value As Date)

            SetPropertyValue("DateTo", _DateTo, value)

        End Set
    End Property
    ''' <summary>
    ''' Opening balance in HUF before DateFrom. The four balance fields are plain stored values, so
    ''' they change only when RecalculateBallance runs or a user edits them.
    ''' </summary>
    Private _BallanceFromHUF As Double = 0
    Public Property BallanceFromHUF() As Double
        Get
            Return _BallanceFromHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceFromHUF", _BallanceFromHUF, value)
        End Set
    End Property

    Private _BallanceToHUF As Double = 0
    Public Property BallanceToHUF() As Double
        Get
            Return _BallanceToHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceToHUF", _BallanceToHUF, value)
        End Set
    End Property
    Private _BallanceFromDEV As Double = 0
    Public Property BallanceFromDEV() As Double
        Get
            Return _BallanceFromDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceFromDEV", _BallanceFromDEV, value)
        End Set
    End Property

    Private _BallanceToDEV As Double = 0
    Public Property BallanceToDEV() As Double
        Get
            Return _BallanceToDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceToDEV", _BallanceToDEV, value)
        End Set
    End Property
    Private _ObjectCreated As DateTime
    ''' <summary>
    ''' NonCloneable keeps the creation stamp from being copied to a clone, so a clone receives its
    ''' own stamp from OnSaving when first saved.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _UserCreated As User
    <NonCloneable()> _
   Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)

            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)

        End Set
    End Property

    Private _GLClosingTime As GLClosingTime
    ''' <summary>
    ''' Hidden from the UI by Browsable(False). Nothing in this class assigns it.
    ''' </summary>
    <Browsable(False)> _
   Public Property GLClosingTime() As GLClosingTime
        Get
            Return _GLClosingTime
        End Get
        Set(ByVal value As GLClosingTime)
            SetPropertyValue(Of GLClosingTime)("GLClosingTime", _GLClosingTime, value)
        End Set
    End Property

#End Region

#Region " Methods "
    ''' <summary>
    ''' Recomputes all four balances. The opening balance comes from posted GL rows for this asset
    ''' dated before DateFrom. The closing balance is the opening balance plus the net totals of the
    ''' GLCassa behind each return row.
    ''' </summary>
    Public Sub RecalculateBallance()
        ' With no asset chosen there is nothing to filter GL rows by, so the stored balances are
        ' left as they are.
        If Me.LiquidAssets Is Nothing Then Exit Sub
        ' Dates before 1 January 2000 are treated as not set, which covers an unassigned Date
        ' whose default is 1 January of year 1. The balances are then left unchanged rather than
        ' reset.
        If DateFrom < New DateTime(2000, 1, 1) Then Exit Sub
        ' All four figures are zeroed first, so a group list that comes back empty yields an
        ' opening balance of 0.
        BallanceFromHUF = 0
        BallanceFromDEV = 0
        BallanceToHUF = 0
        BallanceToDEV = 0

        Dim _GLRows As XPCollection(Of GLRows)
        ' The database-side filter keeps GL rows whose header has a non-empty document number, is
        ' not reversed (IsStorno), and has an execution date, with time stripped by GetDate,
        ' before DateFrom's date.
        _GLRows = New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse("GetDate(GLHeader.DateExecution)<? and GLHeader.DocumentNumber<>'' and GLHeader.IsStorno=False", DateFrom.Date))

        ' The in-memory query narrows further. It keeps rows of this very asset instance, which
        ' compares correctly because XPO returns one instance per key in a session, and whose
        ' header is not editable. It then groups them by header CustomersFrom and asset and sums
        ' the four amount columns.
        Dim q = From GLRows As GLRows In _GLRows _
        Where GLRows.GLHeader.DateExecution.Date < DateFrom.Date And GLRows.LiquidAssets Is Me.LiquidAssets _
        And GLRows.GLHeader.IsEditable = False And Not String.IsNullOrEmpty(GLRows.GLHeader.DocumentNumber) _
        And Not GLRows.GLHeader Is Nothing _
        Group GLRows By GLRows.GLHeader.CustomersFrom, GLRows.LiquidAssets Into g = Group _
        Select CustomersFrom, LiquidAssets, InAmountHUF = g.Sum(Function(inv) inv.InAmountHUF), _
        OutAmountHUF = g.Sum(Function(inv) inv.OutAmountHUF), InAmountDEV = g.Sum(Function(inv) inv.InAmountDEV), _
        OutAmountDEV = g.Sum(Function(inv) inv.OutAmountDEV)

        ' Every group is added to the same pair of totals, so the opening balance spans all
        ' CustomersFrom values for the asset. Groups with In 1000 / Out 300 and In 200 / Out 50
        ' give BallanceFromHUF 850.
        For Each item In q
            BallanceFromHUF = BallanceFromHUF + (item.InAmountHUF - item.OutAmountHUF)
            BallanceFromDEV = BallanceFromDEV + (item.InAmountDEV - item.OutAmountDEV)
        Next

        Dim addHUF As Double = 0
        Dim addDEV As Double = 0
        ' Movements inside the period come only from the return rows' cassa totals, not from a
        ' date-range query. One cassa with TotalInAmountHUF 400 and TotalOutAmountHUF 100 gives
        ' addHUF 300.
        For Each item In LiquidAssetsReturnRows
            addHUF = addHUF + (item.GLCassa.TotalInAmountHUF - item.GLCassa.TotalOutAmountHUF)
            addDEV = addDEV + (item.GLCassa.TotalInAmountDEV - item.GLCassa.TotalOutAmountDEV)
        Next item

        ' Continuing the example, an opening 850 plus 300 gives BallanceToHUF 1150. The DEV pair
        ' is computed the same way.
        BallanceToHUF = BallanceFromHUF + addHUF
        BallanceToDEV = BallanceFromDEV + addDEV

    End Sub

#End Region
End Class
#End Region
