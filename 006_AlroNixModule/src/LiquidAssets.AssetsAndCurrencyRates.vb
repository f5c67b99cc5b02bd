' Models a liquid asset, such as a cash desk or an account, and computes foreign-currency exchange
' rates for movements booked against it. The persisted properties set the asset's type, currency,
' document numbering, report layouts and ledger accounts. Appearance rules and conditional
' required-field rules hide or require fields according to LiquidAssetsType and IsRounding. The
' rate functions read posted GLRows for the asset. GetCurrencyRateFIFO matches an outgoing amount
' against the oldest unconsumed incoming rows and records the matches as GLRowsFIFO links.
' GetCurrencyRateAverage weights all of the year's posted movements together. GetCurrencyRateDate
' chooses a stored or average rate according to transaction type. GetChartOfAccounts resolves a
' ledger account per year through the LiquidAssetsYear overrides.
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base.General
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Data.Filtering.Helpers
Imports System.Windows.Forms
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' The first rule hides the number generators and report layout when LiquidAssetsType is 1, which
''' matches the TargetCriteria on their required-field rules. The other two rules show the rounding
''' accounts only for types 0 and 2, and only when IsRounding is checked.
''' </summary>
<DefaultClassOptions, NavigationItem("FinancialStock"), Appearance("HIDE if BANK", AppearanceItemType.ViewItem, "LiquidAssetsType=1", TargetItems:="NumberGeneratorOut;NumberGeneratorIn;ReportData", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide),
Appearance("HIDE IsRounding", AppearanceItemType.ViewItem, "LiquidAssetsType in (1,3,4,5,6,7,8)", TargetItems:="IsRounding;ChartOfAccountsPlus;ChartOfAccountsMinus", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide),
Appearance("HIDE IsRounding ChartsOfAccounts", AppearanceItemType.ViewItem, "IsRounding != 'True'", TargetItems:="ChartOfAccountsPlus;ChartOfAccountsMinus", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
Public Class LiquidAssets
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' AfterConstruction runs only for newly created objects, not for objects loaded from storage,
    ''' so the three flags start as False only on new records.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        NoPrint = False
        NoDocumentNumber = False
        NoTimeCheck = False
    End Sub

    Dim _ShortName As String
    <RuleRequiredField("LiquidAssets-ShortName", DefaultContexts.Save)>
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    ''' <summary>
    ''' ImmediatePostData sends each change to the view at once, so the type-based appearance rules
    ''' re-evaluate while the user edits the record.
    ''' </summary>
    Dim _LiquidAssetsType As eLiquidAssetsType = eLiquidAssetsType.NormalCheckout
    <RuleRequiredField("LiquidAssets-LiquidAssetsType", DefaultContexts.Save),
    ImmediatePostData>
    Public Property LiquidAssetsType As eLiquidAssetsType
        Get
            Return _LiquidAssetsType
        End Get
        Set(ByVal value As eLiquidAssetsType)
            SetPropertyValue("LiquidAssetsType", _LiquidAssetsType, value)
        End Set
    End Property
    Dim _Description As String
    <RuleRequiredField("LiquidAssets-Description", DefaultContexts.Save)>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property
    Dim _CustomerFrom As CustomersFrom
    <RuleRequiredField("LiquidAssets-CustomersFrom", DefaultContexts.Save)>
    Public Property CustomerFrom As CustomersFrom
        Get
            Return _CustomerFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomerFrom", _CustomerFrom, value)
        End Set
    End Property
    Dim _NumberGeneratorOut As NumberGenerator
    ''' <summary>
    ''' The rule applies only when LiquidAssetsType is not 1, the same condition under which the
    ''' appearance rule shows this field. A required field is therefore never hidden.
    ''' </summary>
    <RuleRequiredField("LiquidAssets-NumberGeneratorOut", DefaultContexts.Save, TargetCriteria:="LiquidAssetsType !=1")>
    Public Property NumberGeneratorOut As NumberGenerator
        Get
            Return _NumberGeneratorOut
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue("NumberGeneratorOut", _NumberGeneratorOut, value)
        End Set
    End Property
    Dim _NumberGeneratorIn As NumberGenerator
    <RuleRequiredField("LiquidAssets-NumberGeneratorIn", DefaultContexts.Save, TargetCriteria:="LiquidAssetsType !=1")>
    Public Property NumberGeneratorIn As NumberGenerator
        Get
            Return _NumberGeneratorIn
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue("NumberGeneratorIn", _NumberGeneratorIn, value)
        End Set
    End Property

    Dim _Active As Boolean = True
    Public Property Active As Boolean
        Get
            Return _Active
        End Get
        Set(value As Boolean)
            SetPropertyValue("Active", _Active, value)
        End Set
    End Property

    Dim _ImagePicture As Image
    <ValueConverter(GetType(ImageValueConverter))>
    <Browsable(False)>
    Public Property ImagePicture As Image
        Get
            Return _ImagePicture
        End Get
        Set(value As Image)
            ' Assigning the same Image instance again returns early, so no change notification is
            ' raised.
            If _ImagePicture Is value Then Return
            SetPropertyValue("ImagePicture", _ImagePicture, value)
        End Set
    End Property

    Dim _ChartOfAccounts As ChartOfAccounts
    <Browsable(False)>
    Public Property ChartOfAccounts As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts", _ChartOfAccounts, value)
        End Set
    End Property

    Dim _CurrencyName As CurrencyName
    <RuleRequiredField("LiquidAssets-CurrencyName", DefaultContexts.Save)>
    Public Property CurrencyName As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    Dim _ReportData As ReportData
    <RuleRequiredField("LiquidAssets-ReportData", DefaultContexts.Save, TargetCriteria:="LiquidAssetsType !=1")>
    Public Property ReportData As ReportData
        Get
            Return _ReportData
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue("ReportData", _ReportData, value)
        End Set
    End Property
    Dim _ReportData_Return As ReportData
    Public Property ReportData_Return As ReportData
        Get
            Return _ReportData_Return
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue("ReportData_Return", _ReportData_Return, value)
        End Set
    End Property

    Dim _IsRounding As Boolean = False
    ''' <summary>
    ''' ImmediatePostData lets the IsRounding-based appearance rule show or hide the plus and minus
    ''' accounts as soon as the box is toggled.
    ''' </summary>
    <RuleRequiredField("LiquidAssets-IsRounding", DefaultContexts.Save, TargetCriteria:="LiquidAssetsType in (0,2)"), ImmediatePostData>
    Public Property IsRounding As Boolean
        Get
            Return _IsRounding
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsRounding", _IsRounding, value)
        End Set
    End Property
    Dim _ChartOfAccountsPlus As ChartOfAccounts
    <Browsable(False)>
    Public Property ChartOfAccountsPlus As ChartOfAccounts
        Get
            Return _ChartOfAccountsPlus
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccountsPlus", _ChartOfAccountsPlus, value)
        End Set
    End Property
    Dim _ChartOfAccountsMinus As ChartOfAccounts
    <Browsable(False)>
    Public Property ChartOfAccountsMinus As ChartOfAccounts
        Get
            Return _ChartOfAccountsMinus
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccountsMinus", _ChartOfAccountsMinus, value)
        End Set
    End Property
    Dim _NoPrint As Boolean
    Public Property NoPrint As Boolean
        Get
            Return _NoPrint
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("NoPrint", _NoPrint, value)
        End Set
    End Property
    Private _NoDocumentNumber As Boolean
    Public Property NoDocumentNumber As Boolean
        Get
            Return _NoDocumentNumber
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("NoDocumentNumber", _NoDocumentNumber, value)
        End Set
    End Property
    Private _NoTimeCheck As Boolean
    Public Property NoTimeCheck As Boolean
        Get
            Return _NoTimeCheck
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("NoTimeCheck", _NoTimeCheck, value)
        End Set
    End Property
    ''------------------------------------------------------------------------------------
    ''-Átlagköltség, Dátum árfolyamszámítás a tárgyévre vonatkozóan
    ''------------------------------------------------------------------------------------
    Public Function GetCurrencyRateFIFO(ByVal _uow As Session, ByVal _LiquidAssets As LiquidAssets, ByVal _AmountDEV As Double, ByVal _DateClose As Date,
                                       ByVal _GLRows_Out As Guid) As Double
        ' Accumulates the foreign amount actually matched (_currencyRate) and its HUF value
        ' (_amountHUF). It returns their ratio as the FIFO rate for the outgoing row identified by
        ' _GLRows_Out.
        Dim _currencyRate As Double = 0
        Dim _amountHUF As Double = 0
        Dim _amountHUFTemp As Double = 0
        Dim _GLRowsFIFO As GLRowsFIFO
        Dim arr As New ArrayList
        Dim GLRowsToModify As New GLRowsToModify_AmountDEVFIFO
        Dim _GLRows As GLRows
        Dim _checkAmountDEV As Double = _AmountDEV
        Dim _GLRows_Out_Object As GLRows = _uow.GetObjectByKey(Of GLRows)(_GLRows_Out)
        ' Candidates are posted rows of this asset that have incoming foreign currency not yet
        ' fully consumed (InAmountDEV > AmountDEVFIFO), dated strictly before _DateClose. They are
        ' processed oldest first.
        Dim _GLRowslist As New XPCollection(Of GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _uow, CriteriaOperator.Parse("LiquidAssets.Oid=? And GLHeader.IsEditable=False And InAmountDEV>0 And InAmountDEV>AmountDEVFIFO And GetDate(GLHeader.DateExecution)<?",
                                                                                     _LiquidAssets.Oid, _DateClose))
        _GLRowslist.Sorting.Add(New SortProperty("GLHeader.DateExecution", SortingDirection.Ascending))

        Dim _GLRowsFIFOlist As New XPCollection(Of GLRowsFIFO)(PersistentCriteriaEvaluationBehavior.InTransaction, _uow, CriteriaOperator.Parse("GLRowsOut.Oid=?", _GLRows_Out))
        ' Links left by an earlier run for this same outgoing row are deleted first, so that a
        ' recalculation does not add a second set of GLRowsFIFO records.
        _uow.Delete(_GLRowsFIFOlist)

        For Each _GLRows In _GLRowslist

            GLRowsToModify = New GLRowsToModify_AmountDEVFIFO
            ' The row's remaining capacity is InAmountDEV - AmountDEVFIFO. For a need of 150 and
            ' rows A (capacity 100, rate 380) and B (capacity 200, rate 400): A takes 100 for
            ' 38000 HUF through the Else branch, and B takes the last 50 for 20000 HUF. The result
            ' is 58000 / 150 ≈ 386.67.
            If _GLRows.InAmountDEV - _GLRows.AmountDEVFIFO >= _AmountDEV Then
                _amountHUFTemp = _AmountDEV
                GLRowsToModify.Oid = _GLRows.Oid
                GLRowsToModify.AmountDEVFIFO += _amountHUFTemp
                arr.Add(GLRowsToModify)
                _currencyRate = _currencyRate + _AmountDEV
                _amountHUF = _amountHUF + (_AmountDEV * _GLRows.CurrencyRate)
                _AmountDEV = 0
            Else
                _amountHUFTemp = _GLRows.InAmountDEV - _GLRows.AmountDEVFIFO
                GLRowsToModify.Oid = _GLRows.Oid
                GLRowsToModify.AmountDEVFIFO += _amountHUFTemp
                arr.Add(GLRowsToModify)
                _currencyRate = _currencyRate + _amountHUFTemp
                _amountHUF = _amountHUF + (_amountHUFTemp * _GLRows.CurrencyRate)
                _AmountDEV = _AmountDEV - _amountHUFTemp
            End If
            ' One link is written for each row consumed. OutAmountDEV always holds the full
            ' requested amount, and InAmountDEV holds only the part taken from that incoming row.
            _GLRowsFIFO = New GLRowsFIFO(_uow)
            _GLRowsFIFO.GLRowsIn = _GLRows
            _GLRowsFIFO.GLRowsOut = _GLRows_Out_Object
            _GLRowsFIFO.OutAmountDEV = _checkAmountDEV
            _GLRowsFIFO.InAmountDEV = _amountHUFTemp
            _GLRowsFIFO.Save()

            ' Stops once the need is covered. If the candidates run out first, the loop ends with
            ' _AmountDEV above zero, and the rate covers only the matched part.
            If _AmountDEV = 0 Then Exit For
        Next
        ' Each queued structure started at zero, so its AmountDEVFIFO equals the amount taken. It
        ' is added to the row's stored value only after the candidate collection has been fully
        ' enumerated.
        For Each item In arr
            Dim _GLRowsTemp As GLRowsToModify_AmountDEVFIFO = item
            Dim _ChargeGLRows As GLRows = _uow.GetObjectByKey(Of GLRows)(_GLRowsTemp.Oid)
            _ChargeGLRows.AmountDEVFIFO = _ChargeGLRows.AmountDEVFIFO + _GLRowsTemp.AmountDEVFIFO
            _ChargeGLRows.Save()
        Next

        ' Returns 0 when nothing could be matched, which also avoids dividing by zero.
        If _currencyRate = 0 Then
            Return 0
        Else
            Return _amountHUF / _currencyRate
        End If


    End Function
    ''' <summary>
    ''' Weighted-average rate for the year of _DateClose. It covers posted rows with InAmountDEV
    ''' &gt; 0 from the FirstDayOfYear date through _DateClose inclusive, seeded with the year's
    ''' LiquidAssetsRate totals.
    ''' </summary>
    Public Function GetCurrencyRateAverage(ByVal _uow As Session, ByVal _LiquidAssets As LiquidAssets, ByVal _DateClose As Date) As Double

        Dim _GLRowslist As New XPCollection(Of GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _uow, CriteriaOperator.Parse("LiquidAssets.Oid=? And GLHeader.IsEditable=False And GetDate(GLHeader.DateExecution)<=? and GetDate(GLHeader.DateExecution)>=? and InAmountDEV>0",
                                                                                     _LiquidAssets.Oid, _DateClose, FirstDayOfYear(_DateClose)))
        _GLRowslist.Sorting.Add(New SortProperty("GLHeader.DateExecution", SortingDirection.Ascending))

        Dim _currencyRate As Double = 0
        Dim _amountHUF As Double = 0
        ' The LiquidAssetsRate of the same calendar year supplies the starting foreign and HUF
        ' totals. Without one, both totals start from zero.
        Dim _LiquidAssetsRate As LiquidAssetsRate = _uow.FindObject(Of LiquidAssetsRate)(CriteriaOperator.Parse("LiquidAssets.oid=? and GetYear(DateExecution)=?", _LiquidAssets.Oid, _DateClose.Year))
        If _LiquidAssetsRate IsNot Nothing Then
            _currencyRate = _LiquidAssetsRate.AmountDEV
            _amountHUF = _LiquidAssetsRate.AmountHUF
        End If
        For Each _GLRows As GLRows In _GLRowslist
            Dim _GLRowsFIFOlist As New XPCollection(Of GLRowsFIFO)(PersistentCriteriaEvaluationBehavior.InTransaction, _uow, CriteriaOperator.Parse("GLRowsOut.Oid=?", _GLRows.Oid))
            ' Deletes in this session any GLRowsFIFO links in which the row appears as the
            ' outgoing side.
            _uow.Delete(_GLRowsFIFOlist)
            ' Out amounts are used when present, otherwise In amounts. Every row in the collection
            ' has InAmountDEV > 0, so each row adds to the totals.
            If _GLRows.OutAmountDEV <> 0 Then
                _currencyRate = _currencyRate + _GLRows.OutAmountDEV
                _amountHUF = _amountHUF + _GLRows.OutAmountHUF
            Else
                _currencyRate = _currencyRate + _GLRows.InAmountDEV
                _amountHUF = _amountHUF + _GLRows.InAmountHUF
            End If
        Next
        ' With a seed of 1000 DEV / 380000 HUF and one incoming row of 500 / 200000, the result is
        ' 580000 / 1500 ≈ 386.67.
        If _currencyRate = 0 Then
            Return 0
        Else
            Return _amountHUF / _currencyRate
        End If
    End Function
    Public Function GetCurrencyRateDate(ByVal _ocur As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal _TransactionType As eTransactionType,
                                        ByVal _LiquidAssets As LiquidAssets, ByVal _DateExecution As Date) As Double

        Dim _currencyRate As Double = 0
        ' The UnitOfWork shares the object space's data layer. It is not committed here, so
        ' anything changed through it, such as the deletions in GetCurrencyRateAverage, is
        ' discarded when Using disposes it.
        Using _uow As UnitOfWork = New UnitOfWork(_ocur.Session.DataLayer)

        ' Credit types read a stored daily rate, and debit types use the year's weighted average.
        ' Any other transaction type leaves the result at 0.
        Select Case _TransactionType
            Case eTransactionType.ePartnerCredit, eTransactionType.eNormalCredit
                Dim _CurrencyRateLista As XPCollection(Of CurrencyRate)

                _CurrencyRateLista = New XPCollection(Of CurrencyRate)(_ocur.Session, CriteriaOperator.Parse("CurrencyName=? and LiquidAssets=? and GetDate(DateValid)<=?", _LiquidAssets.CurrencyName, _LiquidAssets, _DateExecution.Date))
                _CurrencyRateLista.Sorting.Add(New SortProperty("DateValid", SortingDirection.Descending))

                ' Only the newest rate on or before the date is examined, because Exit For
                ' runs unconditionally, and it is used. The MNB fallback runs only when this
                ' asset has no rates at all.
                If _CurrencyRateLista.Count > 0 Then
                    For Each _Currencyitem As CurrencyRate In _CurrencyRateLista
                        If _Currencyitem.DateValid.Date <= _DateExecution.Date Then
                            _currencyRate = _Currencyitem.RateAverage
                        End If
                        Exit For
                    Next

                Else
                    ' Used only when this asset has no rate of its own dated on or before the
                    ' execution date. It searches the central IsMNB rates of the same currency
                    ' instead.
                    _CurrencyRateLista = New XPCollection(Of CurrencyRate)(_ocur.Session, CriteriaOperator.Parse("CurrencyName=? and IsMNB=True and GetDate(DateValid)<=?", _LiquidAssets.CurrencyName, _DateExecution.Date))
                    _CurrencyRateLista.Sorting.Add(New SortProperty("DateValid", SortingDirection.Descending))

                    If _CurrencyRateLista.Count > 0 Then
                        For Each _Currencyitem As CurrencyRate In _CurrencyRateLista
                            If _Currencyitem.DateValid.Date <= _DateExecution.Date Then
                                _currencyRate = _Currencyitem.RateAverage
                            End If
                            Exit For
                        Next
                    Else
                        ' With neither an asset rate nor an MNB rate available, the caller
                        ' receives an exception instead of a zero rate.
                        Throw New Exception("*Nincs beállítva sem a pénzeszköz árfolyama sem az MNB árfolyama !")
                    End If
                End If
            Case eTransactionType.ePartnerDebit, eTransactionType.eNormalDebit
                ' Runs against the temporary UnitOfWork, with the execution date serving as the
                ' closing date.
                _currencyRate = _LiquidAssets.GetCurrencyRateAverage(_uow, _LiquidAssets, _DateExecution)
        End Select
        End Using
        Return _currencyRate
    End Function

    ''' <summary>
    ''' Holds a pending AmountDEVFIFO increment for one GLRows row, keyed by its Oid. As a value
    ''' type, each instance added to the ArrayList is stored as its own boxed copy.
    ''' </summary>
    Structure GLRowsToModify_AmountDEVFIFO
        Public Oid As Guid
        Public AmountDEVFIFO As Double
    End Structure

    ''' <summary>
    ''' Collection end of the association used by GetChartOfAccounts to find a per-year override.
    ''' </summary>
    <Association("LiquidAssets-LiquidAssetsYear", GetType(LiquidAssetsYear)), VisibleInListView(False), VisibleInLookupListView(False)>
    Public ReadOnly Property LiquidAssetsYear As XPCollection(Of LiquidAssetsYear)
        Get
            Return GetCollection(Of LiquidAssetsYear)("LiquidAssetsYear")
        End Get
    End Property

    ''' <summary>
    ''' Collection end of the LiquidAssets-LiquidAssetsRate association. GetCurrencyRateAverage
    ''' queries the session for the year's rate instead of reading this collection.
    ''' </summary>
    <Association("LiquidAssets-LiquidAssetsRate", GetType(LiquidAssetsRate)), VisibleInListView(False), VisibleInLookupListView(False)>
    Public ReadOnly Property LiquidAssetsRate As XPCollection(Of LiquidAssetsRate)
        Get
            Return GetCollection(Of LiquidAssetsRate)("LiquidAssetsRate")
        End Get
    End Property


    ''' <summary>
    ''' Starts from the asset's own account for the chosen mode. The first LiquidAssetsYear whose
    ''' AccountYear equals _AccountYear replaces it, even when that year's slot is Nothing. For year
    ''' Y with an override row, the override's account is returned. A _Mode matching none of the
    ''' three cases returns Nothing.
    ''' </summary>
    Public Function GetChartOfAccounts(_AccountYear As Long, _Mode As Long) As ChartOfAccounts
        Dim d As ChartOfAccounts = Nothing
        Select Case _Mode
            Case eAccountMode.Normal
                d = _ChartOfAccounts
                For Each _LAY As LiquidAssetsYear In Me.LiquidAssetsYear
                    If _LAY.AccountYear = _AccountYear Then
                        d = _LAY.ChartOfAccounts
                        Exit For
                    End If
                Next
            Case eAccountMode.Minus
                d = ChartOfAccountsMinus
                For Each _LAY As LiquidAssetsYear In Me.LiquidAssetsYear
                    If _LAY.AccountYear = _AccountYear Then
                        d = _LAY.ChartOfAccountsMinus
                        Exit For
                    End If
                Next
            Case eAccountMode.Plus
                d = ChartOfAccountsPlus
                For Each _LAY As LiquidAssetsYear In Me.LiquidAssetsYear
                    If _LAY.AccountYear = _AccountYear Then
                        d = _LAY.ChartOfAccountsPlus
                        Exit For
                    End If
                Next
        End Select
        Return d
    End Function
End Class
