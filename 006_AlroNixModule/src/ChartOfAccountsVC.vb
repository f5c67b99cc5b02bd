' Adds actions to chart-of-accounts views that build and maintain a yearly chart of accounts
' stored as XPO persistent objects. These actions copy one year's accounts and year-scoped posting
' parameters into another year, rebuild each account's parent from its number, count posted ledger
' rows per account, list those rows, and close or reopen a year. The copy routines must run in a
' fixed order: accounts, then parents, then parameter records whose account references are
' remapped by account number, then the target year's ledger rows are repointed. Each step needs
' the accounts written by the step before it. Long loops report progress through the InitWork,
' DoWork and FinalWork events, and OnActivated and OnDeactivated switch stock actions off and on
' with one shared key.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

Partial Public Class ChartOfAccountsVC
    Inherits ViewController

    ''' <summary>
    ''' InitWork opens a progress pass. Every caller passes 1 as minimum and step and the number of
    ''' items about to be processed as maximum, and each loop then raises one DoWork per item before
    ''' FinalWork.
    ''' </summary>
    Public Delegate Sub InitWorkEventHandler(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event InitWork As InitWorkEventHandler
    ''' <summary>
    ''' Raised at the top of each loop body, before the item is processed, so a pass that throws has
    ''' already reported the item it failed on.
    ''' </summary>
    Public Delegate Sub DoWorkEventHandler()
    Public Event DoWork As DoWorkEventHandler
    ''' <summary>
    ''' Closes a progress pass. The popup-driven copy also raises it from Finally, so a listener can
    ''' receive it twice in a row, or without a preceding InitWork when an error comes before the
    ''' first pass starts.
    ''' </summary>
    Public Delegate Sub FinalWorkEventHandler()
    Public Event FinalWork As FinalWorkEventHandler

    Public Sub New()
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Stock actions are switched off through each controller's Active list. An entry keyed by the
    ''' empty string set to False keeps that controller inactive until OnDeactivated sets the same
    ''' key back to True for the same view id.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.

        If View.Id = "ChartOfAccountsYear_ListView" Then
            ' On the year list, year records cannot be created, cloned or deleted by hand while
            ' these three controllers are inactive. New year records then come from this
            ' controller's copy actions.
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
        End If
        ' The year detail view gets the same three switches as the list, so opening a single year
        ' does not bring the create, clone and delete actions back.
        If View.Id = "ChartOfAccountsYear_DetailView" Then
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
        End If
        ' In the nested account list of a year, link, unlink and clone are off. Delete stays
        ' available and gets an Executing subscription that OnDeactivated removes again.
        If View.Id = "ChartOfAccountsYear_ChartOfAccounts_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            ' The delegate target is the same method here and in RemoveHandler, so each
            ' deactivation removes exactly what the matching activation added, and repeated
            ' activations do not stack subscriptions.
            AddHandler Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf ChartOfAccountsYear_ChartOfAccounts_ListView_DeleteAction_Executing
        End If

    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
        ' This restores what OnActivated switched off for the year views and the nested account
        ' list. The key must stay the same empty string.
        If View.Id = "ChartOfAccountsYear_ListView" OrElse View.Id = "ChartOfAccountsYear_DetailView" Then
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "ChartOfAccountsYear_ChartOfAccounts_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            RemoveHandler Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf ChartOfAccountsYear_ChartOfAccounts_ListView_DeleteAction_Executing
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds parent and level links for every account of every year. The work runs in a separate
    ''' UnitOfWork on the view's data layer, so pending edits in the view's object space are neither
    ''' read nor saved by this action.
    ''' </summary>
    Private Sub aReCreateChartOfAccounts_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aReCreateChartOfAccounts.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        ' No criteria are given, so all years are loaded. Reading Count loads the collection and
        ' sizes the progress pass.
        Dim _XPCollection = New XPCollection(Of ChartOfAccounts)(uow)
        Dim _ChartOfAccounts As ChartOfAccounts
        Dim ZI As String = "", PARENT As String = ""

        RaiseEvent InitWork(1, 1, _XPCollection.Count)
        For Each _ChartOfAccounts In _XPCollection
            RaiseEvent DoWork()

            ' Parent is set first. RecursiveSetParent commits the UnitOfWork whenever it finds a
            ' parent, so the level links assigned below are written by the next such commit or by
            ' the final one.
            RecursiveSetParent(uow, _ChartOfAccounts.AccountYear, _ChartOfAccounts.AccountNumber, _ChartOfAccounts)


            ' ChartOfAccounts1 to 8 hold the same-year accounts whose numbers are the first 1 to 8
            ' characters of this number. Mid returns the rest of the string when the length runs
            ' past the end. For number 40012, levels 1 to 5 look up 4, 40, 400, 4001 and 40012,
            ' and levels 6 to 8 all resolve to the account itself. A missing prefix makes
            ' FindObject return Nothing and clears that level. Unlike in RecursiveSetParent, these
            ' prefixes are not trimmed.
            _ChartOfAccounts.ChartOfAccounts1 = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_ChartOfAccounts.AccountNumber, 1, 1), _ChartOfAccounts.AccountYear))
            _ChartOfAccounts.ChartOfAccounts2 = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_ChartOfAccounts.AccountNumber, 1, 2), _ChartOfAccounts.AccountYear))
            _ChartOfAccounts.ChartOfAccounts3 = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_ChartOfAccounts.AccountNumber, 1, 3), _ChartOfAccounts.AccountYear))
            _ChartOfAccounts.ChartOfAccounts4 = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_ChartOfAccounts.AccountNumber, 1, 4), _ChartOfAccounts.AccountYear))
            _ChartOfAccounts.ChartOfAccounts5 = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_ChartOfAccounts.AccountNumber, 1, 5), _ChartOfAccounts.AccountYear))
            _ChartOfAccounts.ChartOfAccounts6 = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_ChartOfAccounts.AccountNumber, 1, 6), _ChartOfAccounts.AccountYear))
            _ChartOfAccounts.ChartOfAccounts7 = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_ChartOfAccounts.AccountNumber, 1, 7), _ChartOfAccounts.AccountYear))
            _ChartOfAccounts.ChartOfAccounts8 = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_ChartOfAccounts.AccountNumber, 1, 8), _ChartOfAccounts.AccountYear))

        Next

        ' A final commit writes the level links not yet flushed by a parent commit. The UnitOfWork
        ' is then disposed, and FinalWork follows only after both steps succeed.
        uow.CommitChanges()
        uow.Dispose()

        RaiseEvent FinalWork()

    End Sub

    ''' <summary>
    ''' Finds the nearest existing ancestor by shortening the account number one character at a time
    ''' within the given year, and assigns it as Parent of _ChartOfAccount_Set. For example, with
    ''' 40012, 4001 is tried first. If 4001 is missing, the method recurses and tries 400. If 400
    ''' exists, it becomes the parent and the UnitOfWork is committed. The full number itself is
    ''' never looked up, so an account cannot become its own parent.
    ''' </summary>
    Sub RecursiveSetParent(ByVal _uow As UnitOfWork, ByVal _Year As Long, ByVal _AccountNumber As String, ByVal _ChartOfAccount_Set As ChartOfAccounts)

        Dim ReduceAccountNumber As String
        Dim _ChartOfAccounts As ChartOfAccounts
        ' Only the last character is dropped, then spaces at both ends are trimmed. The number
        ' must not be empty, because Len minus 1 would be -1 and Mid rejects a negative length.
        ReduceAccountNumber = LTrim(RTrim(Mid(_AccountNumber, 1, Len(_AccountNumber) - 1)))
        ' A one-character number shortens to empty and ends the search. The same happens when no
        ' shorter number exists at all, and in both cases an existing Parent is left as it was
        ' rather than cleared.
        If ReduceAccountNumber = "" Then
            Exit Sub
        End If
        _ChartOfAccounts = _uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountYear=? and AccountNumber=?", _Year, ReduceAccountNumber))
        If _ChartOfAccounts Is Nothing Then
            ' Each level removes one character, so recursion depth is at most the number's length
            ' minus one.
            RecursiveSetParent(_uow, _Year, ReduceAccountNumber, _ChartOfAccount_Set)
        Else

            _ChartOfAccount_Set.Parent = _ChartOfAccounts
            ' Commits right after each assignment. Callers that loop over many accounts therefore
            ' write one transaction per account that found a parent, in addition to their own
            ' commits.
            _uow.CommitChanges()
        End If

    End Sub

    ''' <summary>
    ''' Copies the previous calendar year's chart and year-scoped parameters into the current year,
    ''' then repoints this year's ledger rows to the new accounts. Both years come from the time
    ''' returned by GeneralFunction.GetSQLTime. Each copy block runs only when the target year has
    ''' none of its records yet. A second run after success therefore skips every copy and repeats
    ''' only the two ledger-row passes, which touch only rows still pointing at another year's
    ''' account.
    ''' </summary>
    Private Sub aCreateChartOfAccountsYear_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreateChartOfAccountsYear.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _ChartOfAccounts_NEW As ChartOfAccounts

        Dim _ChartOfAccountsYear As ChartOfAccountsYear
        ' AccountYear_OLD is always one less than AccountYear_NEW. Both are read from separate
        ' calls to the same time source, as are the two day bounds below.
        Dim AccountYear_NEW As Long = GeneralFunction.GetSQLTime(os.Session).Year

        Dim AccountYear_OLD As Long = GeneralFunction.GetSQLTime(os.Session).Year - 1

        ' These bounds limit the ledger-row queries at the end to headers executed within the new
        ' year.
        Dim _FirstDayOfYear As Date = GeneralFunction.FirstDayOfYear(GeneralFunction.GetSQLTime(os.Session))
        Dim _LastDayOfYear As Date = GeneralFunction.LastDayOfYear(GeneralFunction.GetSQLTime(os.Session))

        '------------------------------------------Chart of Accounts Year
        _ChartOfAccountsYear = os.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", GeneralFunction.GetSQLTime(os.Session).Year))
        ' The chart is copied only when no year record exists. If a year record already exists,
        ' even without accounts, this whole block including the parent pass is skipped.
        If _ChartOfAccountsYear Is Nothing Then
            _ChartOfAccountsYear = os.CreateObject(Of ChartOfAccountsYear)
            _ChartOfAccountsYear.AccountYear = GeneralFunction.GetSQLTime(os.Session).Year

            ' The source accounts are read through the object space's Session. The copies created
            ' through os therefore live in the same session and can be committed together.
            Dim _XPCollection = New XPCollection(Of ChartOfAccounts)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_OLD))
            Dim _ChartOfAccount As ChartOfAccounts

            ' Progress for the copy pass is sized by the number of previous-year accounts.
            RaiseEvent InitWork(1, 1, _XPCollection.Count)

            For Each _ChartOfAccount In _XPCollection
                RaiseEvent DoWork()
                ' Each copy takes only name and number. Parent is cleared because the old parent
                ' belongs to the previous year; the pass below rebuilds it from new-year accounts.
                ' Level links ChartOfAccounts1 to 8 are not set here.
                _ChartOfAccounts_NEW = os.CreateObject(Of ChartOfAccounts)
                _ChartOfAccounts_NEW.Name = _ChartOfAccount.Name
                _ChartOfAccounts_NEW.Parent = Nothing
                _ChartOfAccounts_NEW.AccountNumber = _ChartOfAccount.AccountNumber
                _ChartOfAccounts_NEW.AccountYear = _ChartOfAccountsYear.AccountYear
                ' Commits once per copied account. The first commit also writes the new year
                ' record; with an empty source year, the commit after the loop saves the year
                ' record alone.
                os.CommitChanges()
            Next
            os.CommitChanges()

            RaiseEvent FinalWork()

            ' Re-queried after the commits so the parent pass sees every copied account. A parent
            ' may have been copied after its child, so parents cannot be resolved during the copy
            ' loop.
            _XPCollection = New XPCollection(Of ChartOfAccounts)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_NEW))

            RaiseEvent InitWork(1, 1, _XPCollection.Count)

            For Each _ChartOfAccount In _XPCollection
                RaiseEvent DoWork()
                ' Each account's parent is the nearest shorter number in the new year, as resolved
                ' by RecursiveSetParent.
                RecursiveSetParent(os.Session, AccountYear_NEW, _ChartOfAccount.AccountNumber, _ChartOfAccount)
                os.CommitChanges()
            Next
            os.CommitChanges()

            RaiseEvent FinalWork()

        End If
        '------------------------------------------Chart of Accounts Year


        Dim _VATYear_NEW As XPCollection(Of VATYear) = New XPCollection(Of VATYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_NEW))
        ' NEW only decides whether this block runs; OLD supplies the records to copy. The same
        ' pair pattern repeats for each parameter type below.
        Dim _VATYear_OLD As XPCollection(Of VATYear) = New XPCollection(Of VATYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_OLD))

        Dim _VATYear As VATYear
        Dim _VATYear_New_Set As VATYear

        '------------------------------------------VAT Year
        If _VATYear_NEW.Count <= 0 Then

            ' Runs only when the new year has no VAT records at all. A partly filled year is not
            ' topped up.
            RaiseEvent InitWork(1, 1, _VATYear_OLD.Count)

            For Each _VATYear In _VATYear_OLD
                RaiseEvent DoWork()
                ' Looks for an existing new-year record with the same VAT before creating one.
                _VATYear_New_Set = os.FindObject(Of VATYear)(CriteriaOperator.Parse("AccountYear=? and VAT=?", AccountYear_NEW, _VATYear.VAT))
                If _VATYear_New_Set Is Nothing Then
                    _VATYear_New_Set = os.CreateObject(Of VATYear)
                    _VATYear_New_Set.VAT = _VATYear.VAT
                    _VATYear_New_Set.AccountYear = AccountYear_NEW
                    If _VATYear.ChartOfAccountsIn IsNot Nothing Then
                        ' Account references are remapped by number: the copy points to the
                        ' new-year account with the same AccountNumber as the old reference. If
                        ' the new year has no such number, FindObject returns Nothing and the
                        ' reference stays empty. The blocks that follow use the same remapping.
                        _VATYear_New_Set.ChartOfAccountsIn = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _VATYear.ChartOfAccountsIn.AccountNumber, AccountYear_NEW))
                    End If
                    If _VATYear.ChartOfAccountsOut IsNot Nothing Then
                        _VATYear_New_Set.ChartOfAccountsOut = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _VATYear.ChartOfAccountsOut.AccountNumber, AccountYear_NEW))
                    End If
                End If
            Next

            ' All VAT copies are saved in one commit.
            os.CommitChanges()
            RaiseEvent FinalWork()
        End If
        '------------------------------------------VAT Year

        '------------------------------------------Controlling Year
        Dim _ControllingYear_NEW As XPCollection(Of ControllingYear) = New XPCollection(Of ControllingYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_NEW))
        Dim _ControllingYear_OLD As XPCollection(Of ControllingYear) = New XPCollection(Of ControllingYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_OLD))

        Dim _ControllingYear As ControllingYear
        Dim _ControllingYear_New_Set As ControllingYear
        ' Same pattern as VAT, keyed by Controlling. Two account references are remapped by
        ' number, each only when the old one is set.
        If _ControllingYear_NEW.Count <= 0 Then
            RaiseEvent InitWork(1, 1, _ControllingYear_OLD.Count)
            For Each _ControllingYear In _ControllingYear_OLD
                RaiseEvent DoWork()
                _ControllingYear_New_Set = os.FindObject(Of ControllingYear)(CriteriaOperator.Parse("AccountYear=? and Controlling=?", AccountYear_NEW, _ControllingYear.Controlling))
                If _ControllingYear_New_Set Is Nothing Then
                    _ControllingYear_New_Set = os.CreateObject(Of ControllingYear)
                    _ControllingYear_New_Set.Controlling = _ControllingYear.Controlling
                    _ControllingYear_New_Set.AccountYear = AccountYear_NEW
                    If _ControllingYear.ChartOfAccounts IsNot Nothing Then
                        _ControllingYear_New_Set.ChartOfAccounts = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _ControllingYear.ChartOfAccounts.AccountNumber, AccountYear_NEW))
                    End If
                    If _ControllingYear.ChartOfAccounts2 IsNot Nothing Then
                        _ControllingYear_New_Set.ChartOfAccounts2 = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _ControllingYear.ChartOfAccounts2.AccountNumber, AccountYear_NEW))
                    End If
                End If
            Next
            ' One commit for all Controlling copies.
            os.CommitChanges()
            RaiseEvent FinalWork()
        End If
        '------------------------------------------Controlling Year

        '------------------------------------------CustomersGLParametersYear
        Dim _CustomersGLParametersYear_NEW As XPCollection(Of CustomersGLParametersYear) = New XPCollection(Of CustomersGLParametersYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_NEW))
        Dim _CustomersGLParametersYear_OLD As XPCollection(Of CustomersGLParametersYear) = New XPCollection(Of CustomersGLParametersYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_OLD))

        Dim _CustomersGLParametersYear As CustomersGLParametersYear
        Dim _CustomersGLParametersYear_New_Set As CustomersGLParametersYear

        ' Keyed by CustomersGLParameters. The In, Out and No references are remapped
        ' independently, and any that is empty in the source stays empty.
        If _CustomersGLParametersYear_NEW.Count <= 0 Then
            RaiseEvent InitWork(1, 1, _CustomersGLParametersYear_OLD.Count)
            For Each _CustomersGLParametersYear In _CustomersGLParametersYear_OLD
                RaiseEvent DoWork()
                _CustomersGLParametersYear_New_Set = os.FindObject(Of CustomersGLParametersYear)(CriteriaOperator.Parse("AccountYear=? and CustomersGLParameters=?", AccountYear_NEW, _CustomersGLParametersYear.CustomersGLParameters))
                If _CustomersGLParametersYear_New_Set Is Nothing Then
                    _CustomersGLParametersYear_New_Set = os.CreateObject(Of CustomersGLParametersYear)
                    _CustomersGLParametersYear_New_Set.CustomersGLParameters = _CustomersGLParametersYear.CustomersGLParameters
                    _CustomersGLParametersYear_New_Set.AccountYear = AccountYear_NEW
                    If _CustomersGLParametersYear.ChartOfAccountsIn IsNot Nothing Then
                        _CustomersGLParametersYear_New_Set.ChartOfAccountsIn = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _CustomersGLParametersYear.ChartOfAccountsIn.AccountNumber, AccountYear_NEW))
                    End If
                    If _CustomersGLParametersYear.ChartOfAccountsOut IsNot Nothing Then
                        _CustomersGLParametersYear_New_Set.ChartOfAccountsOut = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _CustomersGLParametersYear.ChartOfAccountsOut.AccountNumber, AccountYear_NEW))
                    End If
                    If _CustomersGLParametersYear.ChartOfAccountsNo IsNot Nothing Then
                        _CustomersGLParametersYear_New_Set.ChartOfAccountsNo = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _CustomersGLParametersYear.ChartOfAccountsNo.AccountNumber, AccountYear_NEW))
                    End If
                End If
            Next
            ' One commit for all customer parameter copies.
            os.CommitChanges()
            RaiseEvent FinalWork()
        End If
        '------------------------------------------CustomersGLParametersYear

        '------------------------------------------GLHeader_RateDiffParameterYear
        Dim _GLHeader_RateDiffParameterYear_NEW As XPCollection(Of GLHeader_RateDiffParameterYear) = New XPCollection(Of GLHeader_RateDiffParameterYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_NEW))
        Dim _GLHeader_RateDiffParameterYear_OLD As XPCollection(Of GLHeader_RateDiffParameterYear) = New XPCollection(Of GLHeader_RateDiffParameterYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_OLD))

        Dim _GLHeader_RateDiffParameterYear As GLHeader_RateDiffParameterYear
        Dim _GLHeader_RateDiffParameterYear_New_Set As GLHeader_RateDiffParameterYear

        ' Keyed by GLHeader_RateDiffParameter. The rate-difference Loss and Win accounts are read
        ' unconditionally, so each source record is expected to carry both; the rounding accounts
        ' are copied only when set.
        If _GLHeader_RateDiffParameterYear_NEW.Count <= 0 Then
            RaiseEvent InitWork(1, 1, _GLHeader_RateDiffParameterYear_OLD.Count)
            For Each _GLHeader_RateDiffParameterYear In _GLHeader_RateDiffParameterYear_OLD
                RaiseEvent DoWork()
                _GLHeader_RateDiffParameterYear_New_Set = os.FindObject(Of GLHeader_RateDiffParameterYear)(CriteriaOperator.Parse("AccountYear=? and GLHeader_RateDiffParameter=?", AccountYear_NEW, _GLHeader_RateDiffParameterYear.GLHeader_RateDiffParameter))
                If _GLHeader_RateDiffParameterYear_New_Set Is Nothing Then
                    _GLHeader_RateDiffParameterYear_New_Set = os.CreateObject(Of GLHeader_RateDiffParameterYear)
                    _GLHeader_RateDiffParameterYear_New_Set.GLHeader_RateDiffParameter = _GLHeader_RateDiffParameterYear.GLHeader_RateDiffParameter
                    _GLHeader_RateDiffParameterYear_New_Set.AccountYear = AccountYear_NEW
                    _GLHeader_RateDiffParameterYear_New_Set.ChartOfAccounts_RateDiff_Loss = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _GLHeader_RateDiffParameterYear.ChartOfAccounts_RateDiff_Loss.AccountNumber, AccountYear_NEW))
                    _GLHeader_RateDiffParameterYear_New_Set.ChartOfAccounts_RateDiff_Win = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _GLHeader_RateDiffParameterYear.ChartOfAccounts_RateDiff_Win.AccountNumber, AccountYear_NEW))
                    If _GLHeader_RateDiffParameterYear.ChartOfAccounts_Rounding_Loss IsNot Nothing Then
                        _GLHeader_RateDiffParameterYear_New_Set.ChartOfAccounts_Rounding_Loss = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _GLHeader_RateDiffParameterYear.ChartOfAccounts_Rounding_Loss.AccountNumber, AccountYear_NEW))
                    End If
                    If _GLHeader_RateDiffParameterYear.ChartOfAccounts_Rounding_Win IsNot Nothing Then
                        _GLHeader_RateDiffParameterYear_New_Set.ChartOfAccounts_Rounding_Win = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _GLHeader_RateDiffParameterYear.ChartOfAccounts_Rounding_Win.AccountNumber, AccountYear_NEW))
                    End If
                End If
            Next
            ' One commit for all rate-difference copies.
            os.CommitChanges()
            RaiseEvent FinalWork()
        End If
        '------------------------------------------GLHeader_RateDiffParameterYear

        '------------------------------------------LiquidAssetsYear
        Dim _LiquidAssetsYear_NEW As XPCollection(Of LiquidAssetsYear) = New XPCollection(Of LiquidAssetsYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_NEW))
        Dim _LiquidAssetsYear_OLD As XPCollection(Of LiquidAssetsYear) = New XPCollection(Of LiquidAssetsYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_OLD))

        Dim _LiquidAssetsYear As LiquidAssetsYear
        Dim _LiquidAssetsYear_New_Set As LiquidAssetsYear

        ' Keyed by LiquidAssets. The base, Plus and Minus accounts are remapped by number when
        ' set.
        If _LiquidAssetsYear_NEW.Count <= 0 Then
            RaiseEvent InitWork(1, 1, _LiquidAssetsYear_OLD.Count)
            For Each _LiquidAssetsYear In _LiquidAssetsYear_OLD
                RaiseEvent DoWork()
                _LiquidAssetsYear_New_Set = os.FindObject(Of LiquidAssetsYear)(CriteriaOperator.Parse("AccountYear=? and LiquidAssets=?", AccountYear_NEW, _LiquidAssetsYear.LiquidAssets))
                If _LiquidAssetsYear_New_Set Is Nothing Then
                    _LiquidAssetsYear_New_Set = os.CreateObject(Of LiquidAssetsYear)
                    _LiquidAssetsYear_New_Set.LiquidAssets = _LiquidAssetsYear.LiquidAssets
                    _LiquidAssetsYear_New_Set.AccountYear = AccountYear_NEW
                    If _LiquidAssetsYear.ChartOfAccounts IsNot Nothing Then
                        _LiquidAssetsYear_New_Set.ChartOfAccounts = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _LiquidAssetsYear.ChartOfAccounts.AccountNumber, AccountYear_NEW))
                    End If
                    If _LiquidAssetsYear.ChartOfAccountsPlus IsNot Nothing Then
                        _LiquidAssetsYear_New_Set.ChartOfAccountsPlus = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _LiquidAssetsYear.ChartOfAccountsPlus.AccountNumber, AccountYear_NEW))
                    End If
                    If _LiquidAssetsYear.ChartOfAccountsMinus IsNot Nothing Then
                        _LiquidAssetsYear_New_Set.ChartOfAccountsMinus = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _LiquidAssetsYear.ChartOfAccountsMinus.AccountNumber, AccountYear_NEW))
                    End If
                End If
            Next
            ' One commit for all liquid-asset copies.
            os.CommitChanges()
            RaiseEvent FinalWork()
        End If
        '------------------------------------------LiquidAssetsYear

        '------------------------------------------FixedAssetsGLParametersYear
        Dim _FixedAssetsGLParametersYear_NEW As XPCollection(Of FixedAssetsGLParametersYear) = New XPCollection(Of FixedAssetsGLParametersYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_NEW))
        Dim _FixedAssetsGLParametersYear_OLD As XPCollection(Of FixedAssetsGLParametersYear) = New XPCollection(Of FixedAssetsGLParametersYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_OLD))

        Dim _FixedAssetsGLParametersYear As FixedAssetsGLParametersYear
        Dim _FixedAssetsGLParametersYear_New_Set As FixedAssetsGLParametersYear

        ' Keyed by FixedAssetsGLParameters. Credit and debit accounts are remapped by number when
        ' set.
        If _FixedAssetsGLParametersYear_NEW.Count <= 0 Then
            RaiseEvent InitWork(1, 1, _FixedAssetsGLParametersYear_OLD.Count)
            For Each _FixedAssetsGLParametersYear In _FixedAssetsGLParametersYear_OLD
                RaiseEvent DoWork()
                _FixedAssetsGLParametersYear_New_Set = os.FindObject(Of FixedAssetsGLParametersYear)(CriteriaOperator.Parse("AccountYear=? and FixedAssetsGLParameters=?", AccountYear_NEW, _FixedAssetsGLParametersYear.FixedAssetsGLParameters))
                If _FixedAssetsGLParametersYear_New_Set Is Nothing Then
                    _FixedAssetsGLParametersYear_New_Set = os.CreateObject(Of FixedAssetsGLParametersYear)
                    _FixedAssetsGLParametersYear_New_Set.FixedAssetsGLParameters = _FixedAssetsGLParametersYear.FixedAssetsGLParameters
                    _FixedAssetsGLParametersYear_New_Set.AccountYear = AccountYear_NEW
                    If _FixedAssetsGLParametersYear.CreditChartOfAccounts IsNot Nothing Then
                        _FixedAssetsGLParametersYear_New_Set.CreditChartOfAccounts = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _FixedAssetsGLParametersYear.CreditChartOfAccounts.AccountNumber, AccountYear_NEW))
                    End If
                    If _FixedAssetsGLParametersYear.DebitChartOfAccounts IsNot Nothing Then
                        _FixedAssetsGLParametersYear_New_Set.DebitChartOfAccounts = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _FixedAssetsGLParametersYear.DebitChartOfAccounts.AccountNumber, AccountYear_NEW))
                    End If
                End If
            Next
            ' One commit for all fixed-asset parameter copies.
            os.CommitChanges()
            RaiseEvent FinalWork()
        End If
        '------------------------------------------FixedAssetsGLParametersYear

        '------------------------------------------GLRows
        Dim _GLRows As XPCollection(Of GLRows) = New XPCollection(Of GLRows)(os.Session, CriteriaOperator.Parse("DebitChartOfAccounts.AccountYear<>? and GetDate(GLHeader.DateExecution) between (?,?)", AccountYear_NEW, _FirstDayOfYear.Date, _LastDayOfYear.Date))
        ' The query above selects rows whose header execution date, with the time removed by
        ' GetDate, lies between the first and last day of the new year inclusive, and whose debit
        ' account belongs to another year. For example, a row executed in the new year but booked
        ' on last year's account 400 is selected.
        RaiseEvent InitWork(1, 1, _GLRows.Count)

        ' Persistence validation is off only around these commits and is switched back on right
        ' after, or in Finally when a step throws. All calls use the same empty key.
        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)
        Try
        Dim _ChartOfAccounts1, _ChartOfAccounts2 As ChartOfAccounts
        ' Each debit account is swapped for the same-numbered account of the new year. Rows whose
        ' number has no counterpart keep their old account. Rows that are repointed no longer
        ' match the query, which keeps this pass repeatable.
        For Each _GLRows1 As GLRows In _GLRows
            RaiseEvent DoWork()
            If _GLRows1.DebitChartOfAccounts IsNot Nothing Then
                _ChartOfAccounts1 = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountYear=? and AccountNumber=?", AccountYear_NEW, _GLRows1.DebitChartOfAccounts.AccountNumber))
                If _ChartOfAccounts1 IsNot Nothing Then
                    _GLRows1.DebitChartOfAccounts = _ChartOfAccounts1
                End If
            End If
        Next
        ' All debit changes are written in a single commit.
        os.CommitChanges()
        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)

        RaiseEvent FinalWork()

        ' The credit side gets its own query and pass, run after the debit commit. A row with both
        ' accounts in an old year matches both queries and is updated in two separate commits.
        _GLRows = New XPCollection(Of GLRows)(os.Session, CriteriaOperator.Parse("CreditChartOfAccounts.AccountYear<>? and GetDate(GLHeader.DateExecution) between (?,?)", AccountYear_NEW, _FirstDayOfYear.Date, _LastDayOfYear.Date))
        RaiseEvent InitWork(1, 1, _GLRows.Count)

        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)
        Dim _ChartOfAccounts3 As ChartOfAccounts
        For Each _GLRows1 As GLRows In _GLRows
            RaiseEvent DoWork()
            If _GLRows1.CreditChartOfAccounts IsNot Nothing Then
                _ChartOfAccounts3 = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountYear=? and AccountNumber=?", AccountYear_NEW, _GLRows1.CreditChartOfAccounts.AccountNumber))
                If _ChartOfAccounts3 IsNot Nothing Then
                    _GLRows1.CreditChartOfAccounts = _ChartOfAccounts3
                End If
            End If
        Next
        ' Credit changes are committed before Finally switches validation back on.
        os.CommitChanges()
        Finally
            Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
        End Try

        '------------------------------------------GLRows

        RaiseEvent FinalWork()

    End Sub

    ''' <summary>
    ''' Resolves parents only for the selected accounts. Each selected object belongs to the view's
    ''' object space, so it is reloaded by Oid into the UnitOfWork before RecursiveSetParent assigns
    ''' a parent. This keeps child and parent in one session, since XPO does not allow references
    ''' between objects of different sessions.
    ''' </summary>
    Private Sub aReCreateChartOfAccountsParent_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aReCreateChartOfAccountsParent.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
        Dim _ChartOfAccounts As ChartOfAccounts
        ' The view's selection is read as ChartOfAccounts, so the action expects every selected
        ' object to be an account.
        For Each _ChartOfAccounts In View.SelectedObjects
            Dim _ChartOfAccounts_uow As ChartOfAccounts = uow.GetObjectByKey(Of ChartOfAccounts)(_ChartOfAccounts.Oid)
            ' Year and number are read from the view's instance, but only the reloaded instance is
            ' changed.
            RecursiveSetParent(uow, _ChartOfAccounts.AccountYear, _ChartOfAccounts.AccountNumber, _ChartOfAccounts_uow)
        Next
        ' The UnitOfWork commit writes whatever RecursiveSetParent has not committed yet. The
        ' object space commit saves the view's own pending edits, which do not include these
        ' parent changes.
        uow.CommitChanges()
        os.CommitChanges()
    End Sub

    Private Sub ChartOfAccountsYear_ChartOfAccounts_ListView_DeleteAction_Executing(sender As Object, e As Global.System.ComponentModel.CancelEventArgs)

    End Sub

    ''' <summary>
    ''' Stores in RecordCount how many posted ledger rows use each account. It covers the selected
    ''' accounts or, with nothing selected, every account in the list. A row counts once when the
    ''' account is its debit, its credit or both, and only when its header is not editable. For
    ''' example, an account that is debit only on 3 such rows, credit only on 2 and both on 1 gets
    ''' 6, not 7.
    ''' </summary>
    Private Sub aReCreateChartOfAccountsCount_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aReCreateChartOfAccountsCount.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
        Dim _ChartOfAccounts As ChartOfAccounts
        ' Outside a list view no counts change, but the commit, FinalWork and refresh below still
        ' run.
        Dim _View As ListView = TryCast(View, ListView)
        If _View IsNot Nothing Then
            If _View.SelectedObjects.Count > 0 Then

                ' Progress is sized by the selection in this branch and by the list below.
                RaiseEvent InitWork(1, 1, _View.SelectedObjects.Count)
                For Each _ChartOfAccounts In _View.SelectedObjects
                    RaiseEvent DoWork()
                    ' The count runs as a database query through the UnitOfWork, so only committed
                    ' rows are counted. The And and Or inside the lambda become the query's
                    ' criteria instead of being evaluated in memory. The result is written to the
                    ' view's own object.
                    Dim _GLRows As New XPQuery(Of GLRows)(uow)
                    _ChartOfAccounts.RecordCount = _GLRows.Where(Function(_GLRows1) _GLRows1.GLHeader.IsEditable = False And (_GLRows1.DebitChartOfAccounts.Oid = _ChartOfAccounts.Oid Or _GLRows1.CreditChartOfAccounts.Oid = _ChartOfAccounts.Oid)).Count()
                Next

            Else

                ' With no selection, the pass covers CollectionSource.List, the objects the list
                ' currently holds. A filter on the list therefore limits which accounts are
                ' recounted.
                RaiseEvent InitWork(1, 1, _View.CollectionSource.List.Count)
                For Each _ChartOfAccounts In _View.CollectionSource.List
                    RaiseEvent DoWork()
                    Dim _GLRows As New XPQuery(Of GLRows)(uow)
                    _ChartOfAccounts.RecordCount = _GLRows.Where(Function(_GLRows1) _GLRows1.GLHeader.IsEditable = False And (_GLRows1.DebitChartOfAccounts.Oid = _ChartOfAccounts.Oid Or _GLRows1.CreditChartOfAccounts.Oid = _ChartOfAccounts.Oid)).Count()
                Next

            End If
        End If
        ' Saves the new RecordCount values, then refreshes the view so the counts show.
        os.CommitChanges()
        RaiseEvent FinalWork()
        View.Refresh()

    End Sub

    ''' <summary>
    ''' Opens a root list of the posted ledger rows that use the first selected account as debit or
    ''' credit.
    ''' </summary>
    Private Sub aViewGLRowsfromChartOfAccounts_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewGLRowsfromChartOfAccounts.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The list gets a new object space of its own, so it loads rows independently of this
        ' view's unsaved changes.
        Dim os_New As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)


        Dim _CollectionSource As CollectionSource = New CollectionSource(os_New, GetType(GLRows))
        ' Only the first selected object is used. If it is not an account, the action ends without
        ' showing anything.
        Dim _ChartOfAccounts As ChartOfAccounts = TryCast(View.SelectedObjects.Item(0), ChartOfAccounts)
        Dim CriteriaDetailFilter As String = "(DebitChartOfAccounts.Oid=? or CreditChartOfAccounts.Oid=?) and GLHeader.IsEditable=False"

        If _ChartOfAccounts Is Nothing Then
            Exit Sub
        End If


        If RTrim(LTrim(CriteriaDetailFilter)) <> "" Then
            _CollectionSource.BeginUpdateCriteria()
            ' The criteria entry is keyed DetailFilter in the collection source's criteria
            ' dictionary. BeginUpdateCriteria and EndUpdateCriteria apply it as one change. The
            ' Oid is passed twice, once for each placeholder.
            _CollectionSource.Criteria("DetailFilter") = CriteriaOperator.Parse(CriteriaDetailFilter, _ChartOfAccounts.Oid, _ChartOfAccounts.Oid)
            _CollectionSource.EndUpdateCriteria()
            ' Assigning CreatedView makes the framework show this list once the action completes;
            ' True creates it as a root view.
            e.ShowViewParameters.CreatedView = Application.CreateListView("GLRows_ListView_All", _CollectionSource, True)
        End If

    End Sub

    ''' <summary>
    ''' Marks the first selected year as closed and saves it at once through the view's object
    ''' space. Any other pending edits in that object space are saved with it.
    ''' </summary>
    Private Sub aCloseChartOfAccountsYear_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCloseChartOfAccountsYear.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)


        Dim obj_ChartOfAccountsYear As ChartOfAccountsYear = TryCast(View.SelectedObjects.Item(0), ChartOfAccountsYear)
        If Not obj_ChartOfAccountsYear Is Nothing Then
            obj_ChartOfAccountsYear.IsClosed = True
            os.CommitChanges()
        End If

    End Sub
    ''' <summary>
    ''' Reopens the first selected year with the same flow as closing, setting IsClosed to False.
    ''' </summary>
    Private Sub aCloseChartOfAccountsYearBack_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCloseChartOfAccountsYearBack.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)


        Dim obj_ChartOfAccountsYear As ChartOfAccountsYear = TryCast(View.SelectedObjects.Item(0), ChartOfAccountsYear)
        If Not obj_ChartOfAccountsYear Is Nothing Then
            obj_ChartOfAccountsYear.IsClosed = False
            os.CommitChanges()
        End If

    End Sub

    ''' <summary>
    ''' Builds the parameter popup for the any-year copy. A new ChartOfAccountsYearPopup is created
    ''' and shown in its detail view, and Execute reads AccountYear and AccountYearPrev from it.
    ''' </summary>
    Private Sub aCreateCartOfAccountsYearAny_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCreateCartOfAccountsYearAny.CustomizePopupWindowParams
        Dim _ChartOfAccountsYearPopup As ChartOfAccountsYearPopup
        Dim os As XPObjectSpace
        ' The popup has its own object space, separate from the view's. The shown code never
        ' commits the parameter object.
        os = CType(Application.CreateObjectSpace(), XPObjectSpace)
        _ChartOfAccountsYearPopup = os.CreateObject(Of ChartOfAccountsYearPopup)()

        e.View = Application.CreateDetailView(os, "ChartOfAccountsYearPopup_DetailView", True, _ChartOfAccountsYearPopup)
    End Sub

    ''' <summary>
    ''' Runs the same copy sequence as the current-year action, but the target and source years come
    ''' from the popup and all work goes through a new object space that is disposed at the end.
    ''' Accounts, parents, Controlling and customer parameters, and both ledger-row passes commit
    ''' every 50 items plus once after the loop. The VAT, rate-difference, liquid-asset and
    ''' fixed-asset copies commit once per block.
    ''' </summary>
    Private Sub aCreateCartOfAccountsYearAny_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aCreateCartOfAccountsYearAny.Execute
        Dim _ChartOfAccounts_NEW As ChartOfAccounts
        Dim _ChartOfAccountsYear As ChartOfAccountsYear
        Dim os As XPObjectSpace = Nothing
        Try
            ' Audit is off for the whole run through a shared flag, which Finally sets back to
            ' True whatever the outcome.
            GeneralFunction.GLOBAL_HAS_Audit = False
            os = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim _i As Long = 0

            ' Target and source years are read independently from the popup object; the source
            ' year is not derived from the target here.
            Dim AccountYear_NEW As Long = TryCast(e.PopupWindow.View.SelectedObjects(0), ChartOfAccountsYearPopup).AccountYear
            ' The target year becomes the text Y/01/01 and is converted to a date using the
            ' current culture. Afterwards only its Year and the year bounds derived from it are
            ' used.
            Dim Year_NEW As DateTime = CType(AccountYear_NEW.ToString() + "/01/01", Date)
            Dim AccountYear_OLD As Long = TryCast(e.PopupWindow.View.SelectedObjects(0), ChartOfAccountsYearPopup).AccountYearPrev

            ' These bounds limit the ledger-row passes to headers executed within the chosen
            ' target year.
            Dim _FirstDayOfYear As Date = GeneralFunction.FirstDayOfYear(Year_NEW)
            Dim _LastDayOfYear As Date = GeneralFunction.LastDayOfYear(Year_NEW)


            ' Uses Year_NEW.Year, which equals AccountYear_NEW once the conversion has succeeded.
            _ChartOfAccountsYear = os.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", Year_NEW.Year))

            If _ChartOfAccountsYear Is Nothing Then
                _ChartOfAccountsYear = os.CreateObject(Of ChartOfAccountsYear)()
                _ChartOfAccountsYear.AccountYear = Year_NEW.Year
                ' The source accounts come from the popup's previous year, which need not be the
                ' year just before the target.
                Dim _XPCollection = New XPCollection(Of ChartOfAccounts)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_OLD))
                Dim _ChartOfAccount As ChartOfAccounts
                RaiseEvent InitWork(1, 1, _XPCollection.Count)
                For Each _ChartOfAccount In _XPCollection
                    RaiseEvent DoWork()
                    _ChartOfAccounts_NEW = os.CreateObject(Of ChartOfAccounts)()
                    _ChartOfAccounts_NEW.Name = _ChartOfAccount.Name
                    _ChartOfAccounts_NEW.Parent = Nothing
                    _ChartOfAccounts_NEW.AccountNumber = _ChartOfAccount.AccountNumber
                    _ChartOfAccounts_NEW.AccountYear = _ChartOfAccountsYear.AccountYear
                    ' Commits after every 50th copied account. With 120 accounts, commits happen
                    ' at 50 and 100, and the commit after the loop writes the last 20.
                    _i = _i + 1
                    If _i Mod 50 = 0 Then
                        os.CommitChanges()
                    End If
                Next
                os.CommitChanges()
                RaiseEvent FinalWork()
                ' Reloaded after the commits so the parent pass sees every copied account,
                ' including parents copied after their children.
                _XPCollection = New XPCollection(Of ChartOfAccounts)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_NEW))
                RaiseEvent InitWork(1, 1, _XPCollection.Count)
                _i = 0
                For Each _ChartOfAccount In _XPCollection
                    RaiseEvent DoWork()
                    ' Parents are resolved through os.Session. Every parent found commits that
                    ' session inside RecursiveSetParent, on top of the batch commits here.
                    RecursiveSetParent(os.Session, AccountYear_NEW, _ChartOfAccount.AccountNumber, _ChartOfAccount)
                    _i = _i + 1
                    If _i Mod 50 = 0 Then
                        os.CommitChanges()
                    End If
                Next
                os.CommitChanges()
                RaiseEvent FinalWork()
            End If
            Dim _VATYear_NEW As XPCollection(Of VATYear) = New XPCollection(Of VATYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_NEW))
            Dim _VATYear_OLD As XPCollection(Of VATYear) = New XPCollection(Of VATYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_OLD))
            Dim _VATYear As VATYear
            Dim _VATYear_New_Set As VATYear
            ' Runs only when the target year has no VAT records yet, with account references
            ' remapped by number as in the current-year action.
            If _VATYear_NEW.Count <= 0 Then
                RaiseEvent InitWork(1, 1, _VATYear_OLD.Count)
                _i = 0
                For Each _VATYear In _VATYear_OLD
                    RaiseEvent DoWork()
                    _VATYear_New_Set = os.FindObject(Of VATYear)(CriteriaOperator.Parse("AccountYear=? and VAT=?", AccountYear_NEW, _VATYear.VAT))
                    If _VATYear_New_Set Is Nothing Then
                        _VATYear_New_Set = os.CreateObject(Of VATYear)()
                        _VATYear_New_Set.VAT = _VATYear.VAT
                        _VATYear_New_Set.AccountYear = AccountYear_NEW
                        If _VATYear.ChartOfAccountsIn IsNot Nothing Then
                            _VATYear_New_Set.ChartOfAccountsIn = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _VATYear.ChartOfAccountsIn.AccountNumber, AccountYear_NEW))
                        End If
                        If _VATYear.ChartOfAccountsOut IsNot Nothing Then
                            _VATYear_New_Set.ChartOfAccountsOut = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _VATYear.ChartOfAccountsOut.AccountNumber, AccountYear_NEW))
                        End If
                    End If
                Next
                os.CommitChanges()
                RaiseEvent FinalWork()
            End If
            Dim _ControllingYear_NEW As XPCollection(Of ControllingYear) = New XPCollection(Of ControllingYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_NEW))
            Dim _ControllingYear_OLD As XPCollection(Of ControllingYear) = New XPCollection(Of ControllingYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_OLD))
            Dim _ControllingYear As ControllingYear
            Dim _ControllingYear_New_Set As ControllingYear
            ' Controlling copies are batched by 50, like the accounts.
            If _ControllingYear_NEW.Count <= 0 Then
                RaiseEvent InitWork(1, 1, _ControllingYear_OLD.Count)
                _i = 0
                For Each _ControllingYear In _ControllingYear_OLD
                    RaiseEvent DoWork()
                    _ControllingYear_New_Set = os.FindObject(Of ControllingYear)(CriteriaOperator.Parse("AccountYear=? and Controlling=?", AccountYear_NEW, _ControllingYear.Controlling))
                    If _ControllingYear_New_Set Is Nothing Then
                        _ControllingYear_New_Set = os.CreateObject(Of ControllingYear)()
                        _ControllingYear_New_Set.Controlling = _ControllingYear.Controlling
                        _ControllingYear_New_Set.AccountYear = AccountYear_NEW
                        If _ControllingYear.ChartOfAccounts IsNot Nothing Then
                            _ControllingYear_New_Set.ChartOfAccounts = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _ControllingYear.ChartOfAccounts.AccountNumber, AccountYear_NEW))
                        End If
                        If _ControllingYear.ChartOfAccounts2 IsNot Nothing Then
                            _ControllingYear_New_Set.ChartOfAccounts2 = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _ControllingYear.ChartOfAccounts2.AccountNumber, AccountYear_NEW))
                        End If
                    End If
                    _i = _i + 1
                    If _i Mod 50 = 0 Then
                        os.CommitChanges()
                    End If
                Next
                os.CommitChanges()
                RaiseEvent FinalWork()
            End If
            '------------------------------------------Controlling Year

            '------------------------------------------CustomersGLParametersYear
            Dim _CustomersGLParametersYear_NEW As XPCollection(Of CustomersGLParametersYear) = New XPCollection(Of CustomersGLParametersYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_NEW))
            Dim _CustomersGLParametersYear_OLD As XPCollection(Of CustomersGLParametersYear) = New XPCollection(Of CustomersGLParametersYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_OLD))

            Dim _CustomersGLParametersYear As CustomersGLParametersYear
            Dim _CustomersGLParametersYear_New_Set As CustomersGLParametersYear

            ' Customer parameter copies are batched by 50, and each of the three references is
            ' remapped only when it is set.
            If _CustomersGLParametersYear_NEW.Count <= 0 Then
                RaiseEvent InitWork(1, 1, _CustomersGLParametersYear_OLD.Count)
                _i = 0
                For Each _CustomersGLParametersYear In _CustomersGLParametersYear_OLD
                    RaiseEvent DoWork()
                    _CustomersGLParametersYear_New_Set = os.FindObject(Of CustomersGLParametersYear)(CriteriaOperator.Parse("AccountYear=? and CustomersGLParameters=?", AccountYear_NEW, _CustomersGLParametersYear.CustomersGLParameters))
                    If _CustomersGLParametersYear_New_Set Is Nothing Then
                        _CustomersGLParametersYear_New_Set = os.CreateObject(Of CustomersGLParametersYear)()
                        _CustomersGLParametersYear_New_Set.CustomersGLParameters = _CustomersGLParametersYear.CustomersGLParameters
                        _CustomersGLParametersYear_New_Set.AccountYear = AccountYear_NEW
                        If _CustomersGLParametersYear.ChartOfAccountsIn IsNot Nothing Then
                            _CustomersGLParametersYear_New_Set.ChartOfAccountsIn = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _CustomersGLParametersYear.ChartOfAccountsIn.AccountNumber, AccountYear_NEW))
                        End If
                        If _CustomersGLParametersYear.ChartOfAccountsOut IsNot Nothing Then
                            _CustomersGLParametersYear_New_Set.ChartOfAccountsOut = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _CustomersGLParametersYear.ChartOfAccountsOut.AccountNumber, AccountYear_NEW))
                        End If
                        If _CustomersGLParametersYear.ChartOfAccountsNo IsNot Nothing Then
                            _CustomersGLParametersYear_New_Set.ChartOfAccountsNo = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _CustomersGLParametersYear.ChartOfAccountsNo.AccountNumber, AccountYear_NEW))
                        End If
                    End If
                    _i = _i + 1
                    If _i Mod 50 = 0 Then
                        os.CommitChanges()
                    End If
                Next
                os.CommitChanges()
                RaiseEvent FinalWork()
            End If
            '------------------------------------------CustomersGLParametersYear

            '------------------------------------------GLHeader_RateDiffParameterYear
            Dim _GLHeader_RateDiffParameterYear_NEW As XPCollection(Of GLHeader_RateDiffParameterYear) = New XPCollection(Of GLHeader_RateDiffParameterYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_NEW))
            Dim _GLHeader_RateDiffParameterYear_OLD As XPCollection(Of GLHeader_RateDiffParameterYear) = New XPCollection(Of GLHeader_RateDiffParameterYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_OLD))

            Dim _GLHeader_RateDiffParameterYear As GLHeader_RateDiffParameterYear
            Dim _GLHeader_RateDiffParameterYear_New_Set As GLHeader_RateDiffParameterYear

            ' Rate-difference copies commit once after the loop. Loss and Win are read without a
            ' check, so each source record is expected to have both.
            If _GLHeader_RateDiffParameterYear_NEW.Count <= 0 Then
                RaiseEvent InitWork(1, 1, _GLHeader_RateDiffParameterYear_OLD.Count)
                For Each _GLHeader_RateDiffParameterYear In _GLHeader_RateDiffParameterYear_OLD
                    RaiseEvent DoWork()
                    _GLHeader_RateDiffParameterYear_New_Set = os.FindObject(Of GLHeader_RateDiffParameterYear)(CriteriaOperator.Parse("AccountYear=? and GLHeader_RateDiffParameter=?", AccountYear_NEW, _GLHeader_RateDiffParameterYear.GLHeader_RateDiffParameter))
                    If _GLHeader_RateDiffParameterYear_New_Set Is Nothing Then
                        _GLHeader_RateDiffParameterYear_New_Set = os.CreateObject(Of GLHeader_RateDiffParameterYear)
                        _GLHeader_RateDiffParameterYear_New_Set.GLHeader_RateDiffParameter = _GLHeader_RateDiffParameterYear.GLHeader_RateDiffParameter
                        _GLHeader_RateDiffParameterYear_New_Set.AccountYear = AccountYear_NEW
                        _GLHeader_RateDiffParameterYear_New_Set.ChartOfAccounts_RateDiff_Loss = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _GLHeader_RateDiffParameterYear.ChartOfAccounts_RateDiff_Loss.AccountNumber, AccountYear_NEW))
                        _GLHeader_RateDiffParameterYear_New_Set.ChartOfAccounts_RateDiff_Win = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _GLHeader_RateDiffParameterYear.ChartOfAccounts_RateDiff_Win.AccountNumber, AccountYear_NEW))
                        If _GLHeader_RateDiffParameterYear.ChartOfAccounts_Rounding_Loss IsNot Nothing Then
                            _GLHeader_RateDiffParameterYear_New_Set.ChartOfAccounts_Rounding_Loss = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _GLHeader_RateDiffParameterYear.ChartOfAccounts_Rounding_Loss.AccountNumber, AccountYear_NEW))
                        End If
                        If _GLHeader_RateDiffParameterYear.ChartOfAccounts_Rounding_Win IsNot Nothing Then
                            _GLHeader_RateDiffParameterYear_New_Set.ChartOfAccounts_Rounding_Win = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _GLHeader_RateDiffParameterYear.ChartOfAccounts_Rounding_Win.AccountNumber, AccountYear_NEW))
                        End If
                    End If
                Next
                os.CommitChanges()
                RaiseEvent FinalWork()
            End If
            '------------------------------------------GLHeader_RateDiffParameterYear

            '------------------------------------------LiquidAssetsYear
            Dim _LiquidAssetsYear_NEW As XPCollection(Of LiquidAssetsYear) = New XPCollection(Of LiquidAssetsYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_NEW))
            Dim _LiquidAssetsYear_OLD As XPCollection(Of LiquidAssetsYear) = New XPCollection(Of LiquidAssetsYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_OLD))

            Dim _LiquidAssetsYear As LiquidAssetsYear
            Dim _LiquidAssetsYear_New_Set As LiquidAssetsYear

            ' Liquid-asset copies commit once after the loop.
            If _LiquidAssetsYear_NEW.Count <= 0 Then
                RaiseEvent InitWork(1, 1, _LiquidAssetsYear_OLD.Count)
                For Each _LiquidAssetsYear In _LiquidAssetsYear_OLD
                    RaiseEvent DoWork()
                    _LiquidAssetsYear_New_Set = os.FindObject(Of LiquidAssetsYear)(CriteriaOperator.Parse("AccountYear=? and LiquidAssets=?", AccountYear_NEW, _LiquidAssetsYear.LiquidAssets))
                    If _LiquidAssetsYear_New_Set Is Nothing Then
                        _LiquidAssetsYear_New_Set = os.CreateObject(Of LiquidAssetsYear)
                        _LiquidAssetsYear_New_Set.LiquidAssets = _LiquidAssetsYear.LiquidAssets
                        _LiquidAssetsYear_New_Set.AccountYear = AccountYear_NEW
                        If _LiquidAssetsYear.ChartOfAccounts IsNot Nothing Then
                            _LiquidAssetsYear_New_Set.ChartOfAccounts = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _LiquidAssetsYear.ChartOfAccounts.AccountNumber, AccountYear_NEW))
                        End If
                        If _LiquidAssetsYear.ChartOfAccountsPlus IsNot Nothing Then
                            _LiquidAssetsYear_New_Set.ChartOfAccountsPlus = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _LiquidAssetsYear.ChartOfAccountsPlus.AccountNumber, AccountYear_NEW))
                        End If
                        If _LiquidAssetsYear.ChartOfAccountsMinus IsNot Nothing Then
                            _LiquidAssetsYear_New_Set.ChartOfAccountsMinus = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _LiquidAssetsYear.ChartOfAccountsMinus.AccountNumber, AccountYear_NEW))
                        End If
                    End If
                Next
                os.CommitChanges()
                RaiseEvent FinalWork()
            End If
            '------------------------------------------LiquidAssetsYear

            '------------------------------------------FixedAssetsGLParametersYear
            Dim _FixedAssetsGLParametersYear_NEW As XPCollection(Of FixedAssetsGLParametersYear) = New XPCollection(Of FixedAssetsGLParametersYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_NEW))
            Dim _FixedAssetsGLParametersYear_OLD As XPCollection(Of FixedAssetsGLParametersYear) = New XPCollection(Of FixedAssetsGLParametersYear)(os.Session, CriteriaOperator.Parse("AccountYear=?", AccountYear_OLD))

            Dim _FixedAssetsGLParametersYear As FixedAssetsGLParametersYear
            Dim _FixedAssetsGLParametersYear_New_Set As FixedAssetsGLParametersYear

            ' Fixed-asset parameter copies commit once after the loop.
            If _FixedAssetsGLParametersYear_NEW.Count <= 0 Then
                RaiseEvent InitWork(1, 1, _FixedAssetsGLParametersYear_OLD.Count)
                For Each _FixedAssetsGLParametersYear In _FixedAssetsGLParametersYear_OLD
                    RaiseEvent DoWork()
                    _FixedAssetsGLParametersYear_New_Set = os.FindObject(Of FixedAssetsGLParametersYear)(CriteriaOperator.Parse("AccountYear=? and FixedAssetsGLParameters=?", AccountYear_NEW, _FixedAssetsGLParametersYear.FixedAssetsGLParameters))
                    If _FixedAssetsGLParametersYear_New_Set Is Nothing Then
                        _FixedAssetsGLParametersYear_New_Set = os.CreateObject(Of FixedAssetsGLParametersYear)
                        _FixedAssetsGLParametersYear_New_Set.FixedAssetsGLParameters = _FixedAssetsGLParametersYear.FixedAssetsGLParameters
                        _FixedAssetsGLParametersYear_New_Set.AccountYear = AccountYear_NEW
                        If _FixedAssetsGLParametersYear.CreditChartOfAccounts IsNot Nothing Then
                            _FixedAssetsGLParametersYear_New_Set.CreditChartOfAccounts = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _FixedAssetsGLParametersYear.CreditChartOfAccounts.AccountNumber, AccountYear_NEW))
                        End If
                        If _FixedAssetsGLParametersYear.DebitChartOfAccounts IsNot Nothing Then
                            _FixedAssetsGLParametersYear_New_Set.DebitChartOfAccounts = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _FixedAssetsGLParametersYear.DebitChartOfAccounts.AccountNumber, AccountYear_NEW))
                        End If
                    End If
                Next
                os.CommitChanges()
                RaiseEvent FinalWork()
            End If
            '------------------------------------------FixedAssetsGLParametersYear

            '------------------------------------------GLRows
            Dim _GLRows As XPCollection(Of GLRows) = New XPCollection(Of GLRows)(os.Session, CriteriaOperator.Parse("DebitChartOfAccounts.AccountYear<>? and GetDate(GLHeader.DateExecution) between (?,?)", AccountYear_NEW, _FirstDayOfYear.Date, _LastDayOfYear.Date))
            ' Uses the same filter as the current-year action, bounded by the chosen target year's
            ' first and last day.
            RaiseEvent InitWork(1, 1, _GLRows.Count)

            ' Validation stays off through all the batch commits of this pass and is switched back
            ' on after the final commit, or in Finally when a step throws.
            Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)
            Dim _ChartOfAccounts1, _ChartOfAccounts2 As ChartOfAccounts
            _i = 0
            ' Debit repointing commits every 50 rows. Rows without a counterpart number in the
            ' target year keep their old account.
            For Each _GLRows1 As GLRows In _GLRows
                RaiseEvent DoWork()
                If _GLRows1.DebitChartOfAccounts IsNot Nothing Then
                    _ChartOfAccounts1 = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountYear=? and AccountNumber=?", AccountYear_NEW, _GLRows1.DebitChartOfAccounts.AccountNumber))
                    If _ChartOfAccounts1 IsNot Nothing Then
                        _GLRows1.DebitChartOfAccounts = _ChartOfAccounts1
                    End If
                End If
                _i = _i + 1
                If _i Mod 50 = 0 Then
                    os.CommitChanges()
                End If
            Next
            os.CommitChanges()
            Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)

            RaiseEvent FinalWork()

            ' The credit pass starts only after the debit pass has committed. Rows with both
            ' accounts in another year are updated once in each pass.
            _GLRows = New XPCollection(Of GLRows)(os.Session, CriteriaOperator.Parse("CreditChartOfAccounts.AccountYear<>? and GetDate(GLHeader.DateExecution) between (?,?)", AccountYear_NEW, _FirstDayOfYear.Date, _LastDayOfYear.Date))
            RaiseEvent InitWork(1, 1, _GLRows.Count)

            Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)
            Dim _ChartOfAccounts3 As ChartOfAccounts
            _i = 0
            For Each _GLRows1 As GLRows In _GLRows
                RaiseEvent DoWork()
                If _GLRows1.CreditChartOfAccounts IsNot Nothing Then
                    _ChartOfAccounts3 = os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountYear=? and AccountNumber=?", AccountYear_NEW, _GLRows1.CreditChartOfAccounts.AccountNumber))
                    If _ChartOfAccounts3 IsNot Nothing Then
                        _GLRows1.CreditChartOfAccounts = _ChartOfAccounts3
                    End If
                End If
                _i = _i + 1
                If _i Mod 50 = 0 Then
                    os.CommitChanges()
                End If
            Next
            os.CommitChanges()
            Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
            '------------------------------------------GLRows


            RaiseEvent FinalWork()
        Catch ex As Exception
            ' Rethrows the original exception unchanged, and Finally still runs before it leaves
            ' the method.
            Throw
        Finally
            ' Raised on every exit path, so after a normal run listeners receive FinalWork a
            ' second time.
            RaiseEvent FinalWork()
            GeneralFunction.GLOBAL_HAS_Audit = True
            ' Switches validation back on even when a ledger-row pass threw while it was off.
            Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
            If os IsNot Nothing Then
                ' The object space is created inside Try, so it is still Nothing here when the
                ' failure came before or during CreateObjectSpace.
                os.Dispose()
            End If
        End Try
    End Sub


End Class
