' Represents one persistent XPO row on the many side of the GLCardsHeader-GLCardsRows association.
' It carries partner data, source and target account numbers with short names, HUF and DEV debit
' and credit amounts (with a second DEV pair and two currency rates), running balances and
' controlling dimensions. Every setter stores its value through SetPropertyValue, which raises a
' change notification under the given name. Note_Rows is the only setter with a side effect:
' outside session loading and saving, it copies the note into the linked GLRows object.
' BallanceHUF and BallanceDEV have no setter and are derived on every read as debit minus credit.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base.Model
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' DeferredDeletion(False) makes XPO remove a deleted row physically instead of marking it deleted;
''' the row is also hidden from navigation and cannot be created from the UI.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False), DeferredDeletion(False)> _
<AllowSort(False)> _
<Appearance("GLCardsRows -> MainAppearance", Criteria:="1=1", AppearanceItemType:="ViewItem", TargetItems:="*", Context:="ListView")>
Public Class GLCardsRows
    Inherits BaseObject

    ''' <summary>
    ''' Kept as Object rather than GLCardsHeader; the only writer is the typed setter below, so the
    ''' field holds either Nothing or a GLCardsHeader and the CType in the getter does not fail.
    ''' </summary>
    Dim _GLCardsHeader As Object
    Dim _CustomersFrom As CustomersFrom
    Dim _RowIndex As Int64
    Dim _Customers As Customers
    Dim _ConnectInfo As String
    Dim _DocumentNumber As String
    Dim _DateExecution As Date
    Dim _Note_Rows As String
    Dim _DebitAmountHUF As Double
    Dim _CreditAmountHUF As Double
    Dim _DebitAmountDEV As Double
    Dim _CreditAmountDEV As Double
    Dim _DebitAmountDEV2 As Double
    Dim _CreditAmountDEV2 As Double
    Dim _CurrencyRate As Double
    Dim _CurrencyRate2 As Double
    Dim _DebitRAmountHUF As Double
    Dim _CreditRAmountHUF As Double
    Dim _BallanceRulliringHUF As Double
    Dim _BallanceRulliringDEV As Double
    Dim _AccountNumberFrom As String
    Dim _ShortNameFrom As String
    Dim _AccountNumberTo As String
    Dim _ShortNameTo As String
    Dim _UniqueObjects As UniqueObjects
    Dim _Controlling As Controlling
    Dim _JobNumberObjects As JobNumberObjects
    Dim _CostPlace As CostPlace
    Dim _CostHolder As CostHolder

    Dim _GLRows As GLRows
    ''' <summary>
    ''' New rows start as not divided.
    ''' </summary>
    Dim _IsDivided As Boolean = False
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub
    ''' <summary>
    ''' Many side of the association: assigning a header adds this row to that header's GLCardsRows
    ''' collection, and assigning Nothing removes it.
    ''' </summary>
    <Association("GLCardsHeader-GLCardsRows", GetType(GLCardsHeader))>
    Public Property GLCardsHeader() As GLCardsHeader
        Get
            Return CType(_GLCardsHeader, GLCardsHeader)
        End Get
        Set(ByVal Value As GLCardsHeader)
            ' The generic argument is Object so that it matches the field type, which
            ' SetPropertyValue takes by reference.
            SetPropertyValue(Of Object)("GLCardsHeader", _GLCardsHeader, Value)
        End Set
    End Property
    ''' <summary>
    ''' The property is named CustomersForm while its field and type use CustomersFrom; the
    ''' notification name follows the property name, so bindings and the mapped member use
    ''' CustomersForm.
    ''' </summary>
    Public Property CustomersForm() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal Value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersForm", _CustomersFrom, Value)
        End Set
    End Property

    Public Property RowIndex() As Int64
        Get
            Return _RowIndex
        End Get
        Set(ByVal Value As Int64)
            SetPropertyValue(Of Int64)("RowIndex", _RowIndex, Value)
        End Set
    End Property

    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal Value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, Value)
        End Set
    End Property

    ''' <summary>
    ''' The public name ConnectionInfo differs from the field _ConnectInfo; the string passed to
    ''' SetPropertyValue uses the public name.
    ''' </summary>
    Public Property ConnectionInfo() As String
        Get
            Return _ConnectInfo
        End Get
        Set(ByVal Value As String)
            SetPropertyValue(Of String)("ConnectionInfo", _ConnectInfo, Value)
        End Set
    End Property
    Public Property DocumentNumber As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal Value As String)
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, Value)
        End Set
    End Property
    Public Property DateExecution As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal Value As Date)
            SetPropertyValue("DateExecution", _DateExecution, Value)
        End Set
    End Property
    ''' <summary>
    ''' Size(4000) sets the maximum stored length of the note column.
    ''' </summary>
    <Size(4000)> _
    Public Property Note_Rows() As String
        Get
            Return _Note_Rows
        End Get
        Set(ByVal Value As String)
            SetPropertyValue(Of String)("Note_Rows", _Note_Rows, Value)
            ' The guard keeps object loading and saving from pushing the note into GLRows, so
            ' reading a row from the database does not modify its linked GLRows. Both sides of And
            ' are evaluated, which is harmless here because each is a plain flag read.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Not Me.GLRows Is Nothing Then
                    ' Writes only when the text differs, so an unchanged note does not run the
                    ' GLRows setter. VB string comparison treats Nothing and an empty string as
                    ' equal, so changing Nothing to empty writes nothing.
                    If Me._GLRows.NoteRows <> Value Then
                        Me._GLRows.NoteRows = Value
                    End If
                End If
            End If

        End Set
    End Property
    Public Property DebitAmountHUF As Double
        Get
            Return _DebitAmountHUF
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("DebitAmountHUF", _DebitAmountHUF, Value)
        End Set
    End Property
    Public Property CreditAmountHUF As Double
        Get
            Return _CreditAmountHUF
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("CreditAmountHUF", _CreditAmountHUF, Value)
        End Set
    End Property
    Public Property DebitRAmountHUF As Double
        Get
            Return _DebitRAmountHUF
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("DebitRAmountHUF", _DebitRAmountHUF, Value)
        End Set
    End Property
    Public Property CreditRAmountHUF As Double
        Get
            Return _CreditRAmountHUF
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("CreditRAmountHUF", _CreditRAmountHUF, Value)
        End Set
    End Property
    ''' <summary>
    ''' These are plain stored values; nothing in this class computes the running balances, unlike
    ''' BallanceHUF below.
    ''' </summary>
    Public Property BallanceRulliringHUF As Double
        Get
            Return _BallanceRulliringHUF
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("BallanceRulliringHUF", _BallanceRulliringHUF, Value)
        End Set
    End Property
    Public Property BallanceRulliringDEV As Double
        Get
            Return _BallanceRulliringDEV
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("BallanceRulliringDEV", _BallanceRulliringDEV, Value)
        End Set
    End Property
    Public Property AccountNumberFrom As String
        Get
            Return _AccountNumberFrom
        End Get
        Set(ByVal Value As String)
            SetPropertyValue(Of String)("AccountNumberFrom", _AccountNumberFrom, Value)
        End Set
    End Property
    <Size(255)> _
    Public Property ShortNameFrom() As String
        Get
            Return _ShortNameFrom
        End Get
        Set(ByVal Value As String)
            SetPropertyValue(Of String)("ShortNameFrom", _ShortNameFrom, Value)
        End Set
    End Property

    Public Property AccountNumberTo As String
        Get
            Return _AccountNumberTo
        End Get
        Set(ByVal Value As String)
            SetPropertyValue(Of String)("AccountNumberTo", _AccountNumberTo, Value)
        End Set
    End Property
    <Size(255)> _
    Public Property ShortNameTo() As String
        Get
            Return _ShortNameTo
        End Get
        Set(ByVal Value As String)
            SetPropertyValue(Of String)("ShortNameTo", _ShortNameTo, Value)
        End Set
    End Property
    Public Property UniqueObjects() As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal Value As UniqueObjects)
            SetPropertyValue(Of UniqueObjects)("UniqueObjects", _UniqueObjects, Value)
        End Set
    End Property
    ''' <summary>
    ''' Lookup editors offer only Controlling objects whose IsParent is False; the criterion limits
    ''' the choice list, not values assigned in code.
    ''' </summary>
    <DataSourceCriteria("IsParent=False")>
    Public Property Controlling() As Controlling
        Get
            Return _Controlling
        End Get
        Set(ByVal Value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling", _Controlling, Value)
        End Set
    End Property
    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal Value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("JobNumberObjects", _JobNumberObjects, Value)
        End Set
    End Property
    Public Property CostPlace() As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(ByVal Value As CostPlace)
            SetPropertyValue(Of CostPlace)("CostPlace", _CostPlace, Value)
        End Set
    End Property

    Public Property CostHolder() As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(ByVal Value As CostHolder)
            SetPropertyValue(Of CostHolder)("CostHolder", _CostHolder, Value)
        End Set
    End Property
    ''' <summary>
    ''' Hidden from list and lookup views; Note_Rows uses this link to keep the GLRows note in step.
    ''' </summary>
    <VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property GLRows() As GLRows
        Get
            Return _GLRows
        End Get
        Set(ByVal Value As GLRows)
            SetPropertyValue(Of GLRows)("GLRows", _GLRows, Value)
        End Set
    End Property
    ''' <summary>
    ''' Browsable(False) hides the flag from UI editors, so it is changed only in code.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property IsDivided As Boolean
        Get
            Return _IsDivided
        End Get
        Set(ByVal Value As Boolean)
            SetPropertyValue(Of Boolean)("IsDivided", _IsDivided, Value)
        End Set
    End Property
    Public Property DebitAmountDEV As Double
        Get
            Return _DebitAmountDEV
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("DebitAmountDEV", _DebitAmountDEV, Value)
        End Set
    End Property
    Public Property CreditAmountDEV As Double
        Get
            Return _CreditAmountDEV
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("CreditAmountDEV", _CreditAmountDEV, Value)
        End Set
    End Property
    ''' <summary>
    ''' Second DEV debit/credit pair, kept beside CurrencyRate2; neither amount enters BallanceDEV.
    ''' </summary>
    Public Property DebitAmountDEV2 As Double
        Get
            Return _DebitAmountDEV2
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("DebitAmountDEV2", _DebitAmountDEV2, Value)
        End Set
    End Property
    Public Property CreditAmountDEV2 As Double
        Get
            Return _CreditAmountDEV2
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("CreditAmountDEV2", _CreditAmountDEV2, Value)
        End Set
    End Property

    Public Property CurrencyRate As Double
        Get
            Return _CurrencyRate
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("CurrencyRate", _CurrencyRate, Value)
        End Set
    End Property
    Public Property CurrencyRate2 As Double
        Get
            Return _CurrencyRate2
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("CurrencyRate2", _CurrencyRate2, Value)
        End Set
    End Property
    ''' <summary>
    ''' Debit minus credit, recomputed on each read. For example, 1,500 debit and 400 credit give
    ''' 1,100, while 200 debit and 900 credit give -700. With no setter it cannot be assigned and
    ''' raises no change notification of its own.
    ''' </summary>
    Public ReadOnly Property BallanceHUF As Double
        Get
            Return Me.DebitAmountHUF - Me.CreditAmountHUF
        End Get
    End Property

    ''' <summary>
    ''' Uses only the first DEV pair, leaving out DebitAmountDEV2 and CreditAmountDEV2: 120 debit
    ''' and 20 credit give 100.
    ''' </summary>
    Public ReadOnly Property BallanceDEV As Double
        Get
            Return Me.DebitAmountDEV - Me.CreditAmountDEV
        End Get
    End Property


End Class
