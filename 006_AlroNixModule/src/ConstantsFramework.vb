' Defines two XPO persistent classes for cost readings and their Excel batches.
' ImmovablesCostRecordEvents stores one reading for a required parent ImmovablesCostRecord: value,
' date, index, previous value, difference, price and summed price. It derives zero-aligned year,
' quarter and month strings from ReadDate and builds a text from the parent's template.
' ImmovablesCostRecordExcel carries the Excel file attachments and a short name. When it is first
' created, it links itself to every ImmovablesCostRecordMainGroup through new
' ImmovablesCostRecordExcelMainGroup rows, and readings point back to it through
' ImmovablesCostRecordExcel. On their first save, both classes stamp the creating user and a time
' from GetSQLTime.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' The appearance rule colours every view item red when ReadedValueSumPrice is zero or negative, so
''' a new reading with the default 0 also shows red.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
<Appearance("Red if no price", AppearanceItemType:="ViewItem", Criteria:="ReadedValueSumPrice<=0", FontColor:="Red", TargetItems:="*")>
Public Class ImmovablesCostRecordEvents
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' Writing the backing field directly means no change notification is raised while the
        ' object is being constructed.
        _IsReader = False
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' IsNewObject is true only until the first commit, so the creator and creation time are
        ' set once and later saves leave them alone.
        If Session.IsNewObject(Me) Then
            If SecuritySystem.CurrentUser IsNot Nothing Then
                ' The current user belongs to the security system's own session; XPO references
                ' must point to objects in the same session, so the user is reloaded by key into
                ' this object's Session.
                Dim CurUser As User = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
                Me.UserCreated = CurUser
            End If
            Me.DateCreated = GetSQLTime(Session)
        End If

    End Sub

    ''' <summary>
    ''' The Save-context rule blocks saving a reading that has no parent ImmovablesCostRecord.
    ''' </summary>
    <Association("ImmovablesCostRecord-ImmovablesCostRecordEvents", GetType(ImmovablesCostRecord)), RuleRequiredField("ImmovablesCostRecordEvents-ImmovablesCostRecord", DefaultContexts.Save)> _
    Public Property ImmovablesCostRecord As ImmovablesCostRecord
        Get
            Return _ImmovablesCostRecord
        End Get
        Set(value As ImmovablesCostRecord)
            SetPropertyValue(Of ImmovablesCostRecord)("ImmovablesCostRecord", _ImmovablesCostRecord, value)
        End Set
    End Property

    Private _ImmovablesCostRecord As ImmovablesCostRecord

    Public Property ReadedValue As Double
        Get
            Return _ReadedValue
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ReadedValue", _ReadedValue, value)
        End Set
    End Property

    Private _ReadedValue As Double

    Public Property ReadState As eReadState
        Get
            Return _ReadState
        End Get
        Set(value As eReadState)
        End Set
    End Property

    Private _ReadState As eReadState

    ''' <summary>
    ''' ImmediatePostData makes the editor post each change at once, so the year, quarter and month
    ''' strings refresh while the user edits the date.
    ''' </summary>
    <ImmediatePostData>
    Public Property ReadDate As Date
        Get
            Return _ReadDate
        End Get
        Set(value As Date)
            SetPropertyValue("ReadDate", _ReadDate, value)
            ' These three properties have no storage and are computed from ReadDate, so the UI is
            ' only told they changed through these explicit notifications.
            OnChanged("ReadDateYear")
            OnChanged("ReadDateMonth")
            OnChanged("ReadDateQuarter")
        End Set
    End Property

    Private _ReadDate As Date


    Public Property ReadDateYear As String
        Get
            ' Passes the year from DatePart to AlignStr with direction Left, fill "0" and width 4;
            ' an unset ReadDate (Date's default) gives year 1.
            Return AlignStr(DatePart(DateInterval.Year, ReadDate).ToString, GeneralFunction.eDirection.Left, "0", 4)
        End Get
        Set(ByVal value As String)

            SetPropertyValue(Of String)("ReadDateYear", AlignStr(DatePart(DateInterval.Year, ReadDate).ToString, GeneralFunction.eDirection.Left, "0", 4), value)

        End Set
    End Property

    Public Property ReadDateQuarter As String
        Get
            ' DatePart gives a quarter from 1 to 4, passed to AlignStr with fill "0" and width 2;
            ' for example, a May date yields quarter 2.
            Return AlignStr(DatePart(DateInterval.Quarter, ReadDate).ToString, GeneralFunction.eDirection.Left, "0", 2)
        End Get
        Set(ByVal value As String)

            SetPropertyValue(Of String)("ReadDateQuarter", AlignStr(DatePart(DateInterval.Quarter, ReadDate).ToString, GeneralFunction.eDirection.Left, "0", 2), value)

        End Set
    End Property

    Public Property ReadDateMonth As String
        Get
            ' DatePart gives a month from 1 to 12, passed to AlignStr with fill "0" and width 2.
            Return AlignStr(DatePart(DateInterval.Month, ReadDate).ToString, GeneralFunction.eDirection.Left, "0", 2)
        End Get
        Set(ByVal value As String)

            SetPropertyValue(Of String)("ReadDateMonth", AlignStr(DatePart(DateInterval.Month, ReadDate).ToString, GeneralFunction.eDirection.Left, "0", 2), value)

        End Set
    End Property

    Public Property ReadIndex As Long
        Get
            Return _ReadIndex
        End Get
        Set(value As Long)
            SetPropertyValue(Of Long)("ReadIndex", _ReadIndex, value)
        End Set
    End Property

    Private _ReadIndex As Long

    <NonCloneable()> _
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _UserCreated As User

    <NonCloneable()> _
    Public Property DateCreated As Date
        Get
            Return _DateCreated
        End Get
        Set(value As Date)
            SetPropertyValue("DateCreated", _DateCreated, value)
        End Set
    End Property

    Private _DateCreated As Date

    Public Property ImmovablesCostRecordExcel As ImmovablesCostRecordExcel
        Get
            Return _ImmovablesCostRecordExcel
        End Get
        Set(value As ImmovablesCostRecordExcel)
            SetPropertyValue(Of ImmovablesCostRecordExcel)("ImmovablesCostRecordExcel", _ImmovablesCostRecordExcel, value)
        End Set
    End Property

    Private _ImmovablesCostRecordExcel As ImmovablesCostRecordExcel

    Public Property ReadedValuePrev As Double
        Get
            ' Rounding happens both on write and on read, to 4 decimals with ties away from zero;
            ' for example, 0.03125 lies exactly between 0.0312 and 0.0313 and becomes 0.0313.
            Return Math.Round(_ReadedValuePrev, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ReadedValuePrev", _ReadedValuePrev, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _ReadedValuePrev As Double

    Public Property ReadedValueDiff As Double
        Get
            Return Math.Round(_ReadedValueDiff, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ReadedValueDiff", _ReadedValueDiff, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _ReadedValueDiff As Double

    Public Property ReadedValuePrice As Double
        Get
            Return Math.Round(_ReadedValuePrice, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ReadedValuePrice", _ReadedValuePrice, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _ReadedValuePrice As Double

    ''' <summary>
    ''' Unlike the neighbouring amounts, this value is stored and returned unrounded, and it drives
    ''' the red appearance rule on the class.
    ''' </summary>
    Public Property ReadedValueSumPrice As Double
        Get
            Return _ReadedValueSumPrice
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ReadedValueSumPrice", _ReadedValueSumPrice, value)
        End Set
    End Property

    Private _ReadedValueSumPrice As Double

    ''' <summary>
    ''' The contract row link is hidden in detail and lookup views but can still show in list views.
    ''' </summary>
    <VisibleInDetailView(False), VisibleInLookupListView(False)>
    Public Property ContractRows As ContractRows
        Get
            Return _ContractRows
        End Get
        Set(value As ContractRows)
            SetPropertyValue(Of ContractRows)("ContractRows", _ContractRows, value)
        End Set
    End Property

    Private _ContractRows As ContractRows

    Public Property InvoicePeriod As String
        Get
            Return _InvoicePeriod
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("InvoicePeriod", _InvoicePeriod, value)
        End Set
    End Property

    Private _InvoicePeriod As String

    Public Property IsReader As Boolean
        Get
            Return _IsReader
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("IsReader", _IsReader, value)
        End Set
    End Property

    Private _IsReader As Boolean

    ''' <summary>
    ''' Returns an empty string when there is no parent or the parent has no template, so callers
    ''' never receive Nothing.
    ''' </summary>
    Public ReadOnly Property Description_ContractRows As String
        Get
            If ImmovablesCostRecord IsNot Nothing Then
                If ImmovablesCostRecord.Description_ContactRows Is Nothing Then
                    Return ""
                Else
                    ' The parent's Description_ContactRows is a composite format string filled
                    ' with {0} previous, {1} current and {2} difference. For example, the template
                    ' "{0} -> {1} = {2}" with 10, 15.5 and 5.5 gives "10 -> 15.5 = 5.5" in the
                    ' current culture's number format.
                    Return String.Format(ImmovablesCostRecord.Description_ContactRows, Math.Round(ReadedValuePrev, 4, MidpointRounding.AwayFromZero), Math.Round(ReadedValue, 4, MidpointRounding.AwayFromZero), Math.Round(ReadedValueDiff, 4, MidpointRounding.AwayFromZero))
                End If
            Else
                Return ""

            End If

        End Get

    End Property


End Class


''' <summary>
''' ShortName serves as the object's caption, and ExcelFile is the attachment the file-attachment
''' actions open and save.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), DefaultProperty("ShortName"), FileAttachment("ExcelFile")>
Public Class ImmovablesCostRecordExcel
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)

    End Sub
    ''' <summary>
    ''' XPO calls AfterConstruction only for newly created objects, not for objects loaded from the
    ''' database, so the main-group links are built once per batch.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

        ' The criterion "1=1" is always true, so every ImmovablesCostRecordMainGroup is loaded; an
        ' empty table simply creates no links.
        Dim ListOfImmovablesCostRecordMainGroup As XPCollection(Of ImmovablesCostRecordMainGroup) = New XPCollection(Of ImmovablesCostRecordMainGroup)(Session, CriteriaOperator.Parse("1=1"))

        For Each _ICRMG As ImmovablesCostRecordMainGroup In ListOfImmovablesCostRecordMainGroup
            ' Each link row is created in this object's session and starts with IsUseInExcel
            ' enabled, so every main group is included until a user turns it off.
            Dim _NewICREMG As New ImmovablesCostRecordExcelMainGroup(Session)
            _NewICREMG.ImmovablesCostRecordExcel = Me
            _NewICREMG.IsUseInExcel = True
            _NewICREMG.ImmovablesCostRecordMainGroup = _ICRMG
        Next

        ' The setter keeps only the date part of the time returned by GetSQLTime.
        Me.DateExecution = GetSQLTime(Session)

    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        If Session.IsNewObject(Me) Then
            ' ObjectCreated keeps the full timestamp, unlike DateExecution, and is set only on the
            ' first save of a new object.
            Me.ObjectCreated = GetSQLTime(Session)
            If SecuritySystem.CurrentUser IsNot Nothing Then
                ' The user is reloaded into this session for the same reason as in
                ' ImmovablesCostRecordEvents.OnSaving.
                Dim _CurrentUser As User = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
                Me.UserCreated = _CurrentUser
            End If
        End If

    End Sub

    <RuleRequiredField("ImmovablesCostRecordExcel-ShortName", DefaultContexts.Save)>
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _ShortName As String

    <NonCloneable()> _
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _UserCreated As User

    <NonCloneable()> _
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _ObjectCreated As Date

    ''' <summary>
    ''' Size(-1) maps the property to an unlimited-length text column instead of the default string
    ''' size.
    ''' </summary>
    <Size(-1)>
    Public Property ExcelProperty As String
        Get
            Return _ExcelProperty
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ExcelProperty", _ExcelProperty, value)
        End Set
    End Property

    Private _ExcelProperty As String

    ''' <summary>
    ''' Aggregated makes the FileData part of this object, so it is deleted together with it;
    ''' ExpandObjectMembers.Never keeps the file's own members from appearing as separate columns.
    ''' </summary>
    <Aggregated(), ExpandObjectMembers(ExpandObjectMembers.Never)>
    Public Property ExcelFile As FileData
        Get
            Return _ExcelFile
        End Get
        Set(value As FileData)
            SetPropertyValue(Of FileData)("ExcelFile", _ExcelFile, value)
        End Set
    End Property

    Private _ExcelFile As FileData

    <Aggregated(), ExpandObjectMembers(ExpandObjectMembers.Never)>
    Public Property ImportExcelFile As FileData
        Get
            Return _ImportExcelFile
        End Get
        Set(value As FileData)
            SetPropertyValue(Of FileData)("ImportExcelFile", _ImportExcelFile, value)
        End Set
    End Property

    Private _ImportExcelFile As FileData

    Public Property DateExecution As Date
        Get
            ' The time part is stripped on both read and write, so the stored value always falls
            ' at midnight.
            Return _DateExecution.Date
        End Get
        Set(value As Date)
            SetPropertyValue(Of Date)("DateExecution", _DateExecution, value.Date)

        End Set
    End Property
    Private _DateExecution As Date

    Public Property IsEditable As Boolean
        Get
            Return _IsEditable
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("IsEditable", _IsEditable, value)
        End Set
    End Property

    ''' <summary>
    ''' New batches start out editable.
    ''' </summary>
    Private _IsEditable As Boolean = True

    Public Property IsStorno As Boolean
        Get
            Return _IsStorno
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("IsStorno", _IsStorno, value)
        End Set
    End Property

    ''' <summary>
    ''' New batches start out as not reversed.
    ''' </summary>
    Private _IsStorno As Boolean = False


    ''' <summary>
    ''' This collection holds the link rows created in AfterConstruction, one per main group present
    ''' when the batch was created.
    ''' </summary>
    <Association("ImmovablesCostRecordMainGroup-ImmovablesCostRecordExcel", GetType(ImmovablesCostRecordExcelMainGroup)), VisibleInLookupListView(False), VisibleInListView(False)>
    Public ReadOnly Property ImmovablesCostRecordExcelMainGroup As XPCollection(Of ImmovablesCostRecordExcelMainGroup)
        Get
            Return GetCollection(Of ImmovablesCostRecordExcelMainGroup)("ImmovablesCostRecordExcelMainGroup")
        End Get
    End Property


    ''' <summary>
    ''' This is the many side of the association named
    ''' ImmovablesCostRecordExcel-ImmovablesCostRecordExcelImmovables; it is hidden in list and
    ''' lookup views.
    ''' </summary>
    <Association("ImmovablesCostRecordExcel-ImmovablesCostRecordExcelImmovables", GetType(ImmovablesCostRecordExcelImmovables)), VisibleInLookupListView(False), VisibleInListView(False)>
    Public ReadOnly Property ImmovablesCostRecordExcelImmovables As XPCollection(Of ImmovablesCostRecordExcelImmovables)
        Get
            Return GetCollection(Of ImmovablesCostRecordExcelImmovables)("ImmovablesCostRecordExcelImmovables")
        End Get
    End Property


End Class
