' A controller for the registry header detail view that lets users add and delete financial rows
' and controlling rows on the shown header. Each action reads the first selected object as a
' RegistryHeader, copies the header's staging fields into a new row or deletes the rows selected
' in a nested list, commits the view's object space and refreshes. The two contract-based actions
' also attach a contract row to each new controlling row. With a technical contract, the contract
' is found or created automatically up to an amount limit. Otherwise the user picks a contract
' from a popup list that uses its own object space.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.Xpo

Imports DevExpress.ExpressApp.DC

Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

Imports AlroNix.WEB_NAV_Functions


''' <summary>
''' Every action below targets RegistryHeader objects in detail views, so it is only offered while
''' such a view is the controller's view.
''' </summary>
Public Class RegistryFinancialVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Designer constructor: it builds and registers the actions through the parameterless
    ''' constructor first, then adds this controller to the given container so the container can
    ''' dispose it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' MyClass.New calls this class's parameterless constructor, even from a derived class, so
        ' InitializeComponent and RegisterActions always run before the container add.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposing the container also disposes every action that InitializeComponent placed in
        ' it.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the component designer
    'It can be modified using the component designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.aToTable_RRF = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTableD_RRF = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTable_RRFC = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTableD_RRFC = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTable_RRFC_With_TContract = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTable_RRFC_With_RContract = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aToTable_RRF
        '
        Me.aToTable_RRF.Caption = "aToTable_RRF"
        Me.aToTable_RRF.Category = "aToTable_RRF"
        Me.aToTable_RRF.ConfirmationMessage = Nothing
        Me.aToTable_RRF.Id = "aToTable_RRF"
        Me.aToTable_RRF.ImageName = Nothing
        Me.aToTable_RRF.Shortcut = Nothing
        Me.aToTable_RRF.Tag = Nothing
        Me.aToTable_RRF.TargetObjectsCriteria = Nothing
        Me.aToTable_RRF.TargetObjectType = GetType(RegistryHeader)
        Me.aToTable_RRF.TargetViewId = Nothing
        Me.aToTable_RRF.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aToTable_RRF.ToolTip = Nothing
        Me.aToTable_RRF.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aToTableD_RRF
        '
        Me.aToTableD_RRF.Caption = "aToTableD_RRF"
        Me.aToTableD_RRF.Category = "aToTableD_RRF"
        Me.aToTableD_RRF.ConfirmationMessage = Nothing
        Me.aToTableD_RRF.Id = "aToTableD_RRF"
        Me.aToTableD_RRF.ImageName = Nothing
        Me.aToTableD_RRF.Shortcut = Nothing
        Me.aToTableD_RRF.Tag = Nothing
        Me.aToTableD_RRF.TargetObjectsCriteria = Nothing
        Me.aToTableD_RRF.TargetObjectType = GetType(RegistryHeader)
        Me.aToTableD_RRF.TargetViewId = Nothing
        Me.aToTableD_RRF.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aToTableD_RRF.ToolTip = Nothing
        Me.aToTableD_RRF.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aToTable_RRFC
        '
        Me.aToTable_RRFC.Caption = "aToTable_RRFC"
        Me.aToTable_RRFC.Category = "aToTable_RRFC"
        Me.aToTable_RRFC.ConfirmationMessage = Nothing
        Me.aToTable_RRFC.Id = "aToTable_RRFC"
        Me.aToTable_RRFC.ImageName = Nothing
        Me.aToTable_RRFC.Shortcut = Nothing
        Me.aToTable_RRFC.Tag = Nothing
        Me.aToTable_RRFC.TargetObjectsCriteria = Nothing
        Me.aToTable_RRFC.TargetObjectType = GetType(RegistryHeader)
        Me.aToTable_RRFC.TargetViewId = Nothing
        Me.aToTable_RRFC.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aToTable_RRFC.ToolTip = Nothing
        Me.aToTable_RRFC.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aToTableD_RRFC
        '
        Me.aToTableD_RRFC.Caption = "aToTableD_RRFC"
        Me.aToTableD_RRFC.Category = "aToTableD_RRFC"
        Me.aToTableD_RRFC.ConfirmationMessage = Nothing
        Me.aToTableD_RRFC.Id = "aToTableD_RRFC"
        Me.aToTableD_RRFC.ImageName = Nothing
        Me.aToTableD_RRFC.Shortcut = Nothing
        Me.aToTableD_RRFC.Tag = Nothing
        Me.aToTableD_RRFC.TargetObjectsCriteria = Nothing
        Me.aToTableD_RRFC.TargetObjectType = GetType(RegistryHeader)
        Me.aToTableD_RRFC.TargetViewId = Nothing
        Me.aToTableD_RRFC.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aToTableD_RRFC.ToolTip = Nothing
        Me.aToTableD_RRFC.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aToTable_RRFC_With_TContract
        '
        Me.aToTable_RRFC_With_TContract.Caption = "aToTable_RRFC_With_TContract"
        Me.aToTable_RRFC_With_TContract.Category = "aToTable_RRFC_With_TContract"
        Me.aToTable_RRFC_With_TContract.ConfirmationMessage = Nothing
        Me.aToTable_RRFC_With_TContract.Id = "aToTable_RRFC_With_TContract"
        Me.aToTable_RRFC_With_TContract.ImageName = Nothing
        Me.aToTable_RRFC_With_TContract.Shortcut = Nothing
        Me.aToTable_RRFC_With_TContract.Tag = Nothing
        Me.aToTable_RRFC_With_TContract.TargetObjectsCriteria = Nothing
        Me.aToTable_RRFC_With_TContract.TargetObjectType = GetType(RegistryHeader)
        Me.aToTable_RRFC_With_TContract.TargetViewId = Nothing
        Me.aToTable_RRFC_With_TContract.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aToTable_RRFC_With_TContract.ToolTip = Nothing
        Me.aToTable_RRFC_With_TContract.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aToTable_RRFC_With_RContract
        '
        Me.aToTable_RRFC_With_RContract.AcceptButtonCaption = Nothing
        Me.aToTable_RRFC_With_RContract.CancelButtonCaption = Nothing
        Me.aToTable_RRFC_With_RContract.Caption = "aToTable_RRFC_With_RContract"
        Me.aToTable_RRFC_With_RContract.Category = "aToTable_RRFC_With_RContract"
        Me.aToTable_RRFC_With_RContract.ConfirmationMessage = Nothing
        Me.aToTable_RRFC_With_RContract.Id = "aToTable_RRFC_With_RContract"
        Me.aToTable_RRFC_With_RContract.ImageName = Nothing
        Me.aToTable_RRFC_With_RContract.Shortcut = Nothing
        Me.aToTable_RRFC_With_RContract.Tag = Nothing
        Me.aToTable_RRFC_With_RContract.TargetObjectsCriteria = Nothing
        Me.aToTable_RRFC_With_RContract.TargetObjectType = GetType(RegistryHeader)
        Me.aToTable_RRFC_With_RContract.TargetViewId = Nothing
        Me.aToTable_RRFC_With_RContract.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aToTable_RRFC_With_RContract.ToolTip = Nothing
        Me.aToTable_RRFC_With_RContract.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach each Execute handler to these action
    ''' instances.
    ''' </summary>
    Friend WithEvents aToTable_RRF As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTableD_RRF As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTable_RRFC As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTableD_RRFC As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTable_RRFC_With_TContract As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTable_RRFC_With_RContract As DevExpress.ExpressApp.Actions.PopupWindowShowAction

    ''' <summary>
    ''' RegisterActions must follow InitializeComponent, because the action objects only exist in
    ''' the container after that call.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' The checks run each time the controller is activated for a view.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' The nested checks narrow the case to editable account-type headers, then branch on the
        ' financial type of the header's current workflow step.
        If View.Id = "RegistryHeader_DetailView" Then
            Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' SelectedObjects(0) of a detail view is its current object, so this assumes the view
            ' shows an object.
            Dim _RegHead As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
            If Not _RegHead Is Nothing Then
                If Not _RegHead.RegistryType Is Nothing Then
                    If _RegHead.RegistryType.RegistryMainType = eRegistryMainType.eAccount Then
                        If Not _RegHead.IsEditable Then

                        Else
                            Select Case _RegHead.CurrentWorkflowSystemSteps.StepFinancialType

                                Case Is = eStepFinancialType.eCheckVAT

                                Case Is = eStepFinancialType.eCheckVATPlusControlling

                            End Select
                        End If
                    End If
                End If
            End If

        End If


    End Sub

#Region "RRF"
    ''' <summary>
    ''' Adds one financial row by copying the header's VAT-row entry fields (gross amount, VAT, VAT
    ''' date) into a new object. It then commits and refreshes so the nested list shows the row.
    ''' </summary>
    Private Sub aToTable_RRF_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable_RRF.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _RegHead As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
        If Not _RegHead Is Nothing Then
            Dim _RRF As RegistryRowsFinancial = _objectSpace.CreateObject(Of RegistryRowsFinancial)()
            _RRF.RegistryHeader = _RegHead
            _RRF.BruttoAmount = _RegHead.row_VAT_BruttoAmount
            _RRF.VAT = _RegHead.row_VAT
            _RRF.DateVAT = _RegHead.F_DateVAT
            ' The commit saves every pending change in the view's object space, including any
            ' edits the user made to the header itself.
            _objectSpace.CommitChanges()
            View.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the rows the user selected in the nested "RegistryRowsFinancial" list of the detail
    ''' view.
    ''' </summary>
    Private Sub aToTableD_RRF_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTableD_RRF.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _RegHead As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
        If Not _RegHead Is Nothing Then
            ' DirectCast of Nothing yields Nothing, so a view without that item reaches the IsNot
            ' Nothing check instead of failing here.
            Dim propertyEditor As ListPropertyEditor = DirectCast(TryCast(View, DetailView).FindItem("RegistryRowsFinancial"), ListPropertyEditor)
            If propertyEditor IsNot Nothing Then
                _objectSpace.Delete(propertyEditor.ListView.SelectedObjects)
                _objectSpace.CommitChanges()
                View.Refresh()
            End If
        End If

    End Sub

#End Region

#Region "RRFC"


    ''' <summary>
    ''' Adds a controlling row built from the header's row_RRFC_ staging fields, plus the header's
    ''' job number and unique objects. For transfer payment, it first creates the header's bank
    ''' transfer if none exists yet.
    ''' </summary>
    Private Sub aToTable_RRFC_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable_RRFC.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _RegHead As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
        If Not _RegHead Is Nothing Then
            If _RegHead.F_PayMode = ePayMode.InTransfer Then
                ' Both conditions are checked (And does not short-circuit): the transfer is only
                ' created when the header has no transfer rows and BruttoAmountRemainingBank is 0.
                ' It then carries the full gross payment in both currencies.
                If _RegHead.RegistryBankTransfer.Count = 0 And _RegHead.BruttoAmountRemainingBank = 0 Then
                    Dim _RRFBT As RegistryBankTransfer = _objectSpace.CreateObject(Of RegistryBankTransfer)()
                    _RRFBT.RegistryHeader = _RegHead
                    _RRFBT.DatePayment = _RegHead.F_DatePayment
                    _RRFBT.AmountDEV = _RegHead.F_AmountBruttoDEV
                    _RRFBT.AmountHUF = _RegHead.F_AmountBruttoHUF
                End If
            End If
            Dim _RRFC As RegistryRowsFinancialControlling = _objectSpace.CreateObject(Of RegistryRowsFinancialControlling)()
            _RRFC.RegistryHeader = _RegHead
            ' GetObject brings the header's chosen contract row into this object space, so the new
            ' row can reference it and be committed with it.
            _RRFC.ContractRows = _objectSpace.GetObject(Of ContractRows)(_RegHead.row_RRFC_ContractRows)
            _RRFC.Amount = _RegHead.row_RRFC_Amount
            _RRFC.Controlling = _RegHead.row_RRFC_Controlling
            _RRFC.CostHolder = _RegHead.row_RRFC_CostHolder
            _RRFC.CostPlace = _RegHead.row_RRFC_CostPlace
            _RRFC.Note = _RegHead.row_RRFC_Note
            _RRFC.JobNumberObjects = _RegHead.JobNumberObjects
            _RRFC.UniqueObjects = _RegHead.UniqueObjects
            _objectSpace.CommitChanges()
            View.Refresh()
            ' This runs after the commit, so the new default amount is the header's remaining net
            ' amount with the added row already counted. It stays pending in the object space
            ' until the next commit.
            _RegHead.row_RRFC_Amount = _RegHead.NettoAmountRemaining
        End If

    End Sub

    ''' <summary>
    ''' Deletes the controlling rows the user selected in the nested
    ''' "RegistryRowsFinancialControlling" list.
    ''' </summary>
    Private Sub aToTableD_RRFC_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTableD_RRFC.Execute

        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _RegHead As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
        Dim _ListTechnicalContract As New ArrayList

        If Not _RegHead Is Nothing Then
            Dim propertyEditor As ListPropertyEditor = DirectCast(TryCast(View, DetailView).FindItem("RegistryRowsFinancialControlling"), ListPropertyEditor)
            If propertyEditor IsNot Nothing Then
                Dim _RecRow As RegistryRowsFinancialControlling

                For Each _RecRow In propertyEditor.ListView.SelectedObjects
                    If Not _RecRow.ContractRows Is Nothing Then
                        If Not _RecRow.ContractRows.Contracts Is Nothing Then
                            If _RecRow.ContractRows.Contracts.ContractTemplate.IsTechnical Then
                                _ListTechnicalContract.Add(_RecRow.ContractRows)
                            End If
                        End If
                    End If
                Next

                ' The rows are deleted and committed together, so the contract rows they point to
                ' are not deleted by this call.
                _objectSpace.Delete(propertyEditor.ListView.SelectedObjects)
                _objectSpace.CommitChanges()
                View.Refresh()
            End If
        End If

    End Sub


    Private Sub aToTable_RRFC_With_TContract_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable_RRFC_With_TContract.Execute
        ' Turns off persistence validation in this frame so that the commit below is not stopped
        ' by validation rules. It is turned back on when this method ends.
        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", False)
        ' Both SetItemValue calls use the same key, so the Finally call overwrites the False entry
        ' instead of adding another. The exceptions thrown below still pass through Finally.
        Try

        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _RegHead As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
        ' The technical contract template is looked up by the header's issuing customer. The
        ' existing technical contract is then matched on the issuing customer, the customer and
        ' that template together.
        Dim _ContractTempTech As ContractTemplate = _objectSpace.FindObject(Of ContractTemplate)(CriteriaOperator.Parse("CustomersFrom=? And IsTechnical=True", _RegHead.CustomersFrom))
        Dim _ContractTech As Contracts = _objectSpace.FindObject(Of Contracts)(CriteriaOperator.Parse("CustomersFrom=? AND Customers=? AND ContractTemplate=?", _RegHead.CustomersFrom, _RegHead.Customers, _ContractTempTech))

        Dim _ContractRowsTech As ContractRows

        ' A controlling item is required because its TechnicalContractLimit sets the amount cap
        ' below.
        If _RegHead.row_RRFC_Controlling Is Nothing Then
            Throw New Exception("Nincs kiválasztva kontrolling tétel !")
        End If
        Dim LimitTecConrtact As Double = _RegHead.row_RRFC_Controlling.TechnicalContractLimit
        ' A zero limit falls back to 200000. With that default, an amount of 150000 proceeds and
        ' 250000 throws at the Else branch.
        If LimitTecConrtact = 0 Then
            LimitTecConrtact = 200000
        End If
        Dim _RRFBT As RegistryBankTransfer


        If Not _RegHead Is Nothing Then
            If _RegHead.F_PayMode = ePayMode.InTransfer Then
                ' Same rule as in aToTable_RRFC_Execute: the transfer is only created for a
                ' transfer-paid header with no transfers and a zero remaining bank amount.
                If _RegHead.RegistryBankTransfer.Count = 0 And _RegHead.BruttoAmountRemainingBank = 0 Then
                    _RRFBT = _objectSpace.CreateObject(Of RegistryBankTransfer)()
                    _RRFBT.RegistryHeader = _RegHead
                    _RRFBT.DatePayment = _RegHead.F_DatePayment
                    _RRFBT.AmountDEV = _RegHead.F_AmountBruttoDEV
                    _RRFBT.AmountHUF = _RegHead.F_AmountBruttoHUF
                End If

            End If
        End If

        ' The comparison is inclusive, so an amount exactly equal to the limit is accepted.
        If _RegHead.row_RRFC_Amount <= LimitTecConrtact Then

            ' When no technical contract exists for this customer pair, a signed one is created.
            ' Its document number comes from the template's number generator, and its dates come
            ' from the header.
            If _ContractTech Is Nothing Then
                _ContractTech = _objectSpace.CreateObject(Of Contracts)()
                _ContractTech.CustomersFrom = _RegHead.CustomersFrom
                _ContractTech.Customers = _RegHead.Customers
                _ContractTech.ContractTemplate = _ContractTempTech
                _ContractTech.DateCreated = _RegHead.F_DateCreated
                _ContractTech.DateExecution = _RegHead.F_DateExecution
                _ContractTech.DocumentNumber = _ContractTech.ContractTemplate.NumberGenerator.GetNewNumber(_ContractTech.ContractTemplate.NumberGenerator, "", "")
                _ContractTech.State = State.Signed
            End If

            ' A fixed-type contract row is added for the full staging amount, so each call appends
            ' a new row even to an existing contract.
            _ContractRowsTech = _objectSpace.CreateObject(Of ContractRows)()
            _ContractRowsTech.Contracts = _ContractTech
            _ContractRowsTech.CurrencyName = _RegHead.F_CurrencyName
            _ContractRowsTech.ContractRowsType = eContractRowsType.eFix
            _ContractRowsTech.DateExecution = _RegHead.F_DateExecution
            _ContractRowsTech.Controlling = _RegHead.row_RRFC_Controlling

            ' For HUF only the HUF price is set. For another currency the HUF price still holds
            ' the amount, and the DEV price is the amount divided by the rate, e.g. 400000 at rate
            ' 400 gives 1000. A zero rate gives 0 instead of dividing.
            If _RegHead.F_CurrencyName.ShortName = "HUF" Then
                _ContractRowsTech.NettoPriceHUF = _RegHead.row_RRFC_Amount
            Else
                If Not _RegHead.F_CurrencyRate = 0 Then
                    _ContractRowsTech.NettoPriceDEV = _RegHead.row_RRFC_Amount / _RegHead.F_CurrencyRate
                Else
                    _ContractRowsTech.NettoPriceDEV = 0
                End If
                _ContractRowsTech.NettoPriceHUF = _RegHead.row_RRFC_Amount
            End If

            _ContractRowsTech.ShortName = _RegHead.row_RRFC_Note
            _ContractRowsTech.UniqueObjects = _RegHead.UniqueObjects
            ' The loop exits after its first pass, so only the first financial row's VAT is used.
            ' With no financial rows, VAT keeps its default.
            For Each RRF_Row As RegistryRowsFinancial In _RegHead.RegistryRowsFinancial
                _ContractRowsTech.VAT = RRF_Row.VAT

                Exit For
            Next
            _ContractRowsTech.CostHolder = _RegHead.row_RRFC_CostHolder
            _ContractRowsTech.CostPlace = _RegHead.row_RRFC_CostPlace
            _ContractRowsTech.Controlling = _RegHead.row_RRFC_Controlling
            _ContractRowsTech.JobNumberObjects = _RegHead.JobNumberObjects

            ' The controlling row links to the new contract row, so the contract, the contract
            ' row, the controlling row and any bank transfer are all saved by one commit.
            Dim _RRFC As RegistryRowsFinancialControlling = _objectSpace.CreateObject(Of RegistryRowsFinancialControlling)()
            _RRFC.RegistryHeader = _RegHead
            _RRFC.ContractRows = _ContractRowsTech
            _RRFC.Amount = _RegHead.row_RRFC_Amount
            _RRFC.Controlling = _RegHead.row_RRFC_Controlling
            _RRFC.CostHolder = _RegHead.row_RRFC_CostHolder
            _RRFC.CostPlace = _RegHead.row_RRFC_CostPlace
            _RRFC.Note = _RegHead.row_RRFC_Note
            _RRFC.JobNumberObjects = _RegHead.JobNumberObjects
            _RRFC.UniqueObjects = _RegHead.UniqueObjects

            _objectSpace.CommitChanges()
            View.Refresh()

            ' After the commit, the staging amount is reset to the header's remaining net amount,
            ' ready for the next row.
            _RegHead.row_RRFC_Amount = _RegHead.NettoAmountRemaining
        Else
            Dim msg As String = String.Format("Technikai limit van beállítva ! {0}", LimitTecConrtact)
            Throw New Exception(msg)
        End If
        Finally
            Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the popup's contract list in a new object space. The filter keeps contracts of this
    ''' issuing customer and customer whose template has PartnerType 1 and is not technical, and
    ''' whose State is 1 or 2.
    ''' </summary>
    Private Sub aToTable_RRFC_With_RContract_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aToTable_RRFC_With_RContract.CustomizePopupWindowParams
        Dim _objectSpace As XPObjectSpace
        Dim _objectSpace2 As XPObjectSpace

        _objectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        _objectSpace2 = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim _RegHead As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
        Dim _CollSource As CollectionSource = New CollectionSource(_objectSpace, GetType(Contracts))
        _CollSource.BeginUpdateCriteria()
        _CollSource.Criteria.Add("Filter1", CriteriaOperator.Parse("CustomersFrom.Oid=? and Customers.Oid=? and ContractTemplate.PartnerType=1 and ContractTemplate.IsTechnical=False and (State = 1 OR State = 2)", _RegHead.CustomersFrom.Oid, _RegHead.Customers.Oid))
        _CollSource.EndUpdateCriteria()
        ' Passing False creates the list as a non-root view, shown inside the popup window.
        e.View = Application.CreateListView("Contracts_Finder_Payables", _CollSource, False)

    End Sub

    ''' <summary>
    ''' Runs when the popup is accepted. It creates a fixed contract row on the chosen contract and
    ''' a controlling row pointing to it, both from the header's staging fields.
    ''' </summary>
    Private Sub aToTable_RRFC_With_RContract_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aToTable_RRFC_With_RContract.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _RegHead As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
        Dim _Contract As Contracts
        ' Accepting with nothing selected returns without changes.
        If e.PopupWindow.View.SelectedObjects.Count = 0 Then
            Exit Sub
        End If
        ' The selected contract belongs to the popup's own object space, so GetObject loads the
        ' same record into the view's object space before it is referenced.
        _Contract = _objectSpace.GetObject(Of Contracts)(TryCast(e.PopupWindow.View.SelectedObjects(0), Contracts))

        If _Contract Is Nothing Then
            Exit Sub
        End If

        If Not _RegHead Is Nothing And Not _Contract Is Nothing Then

            Dim _ContractRows As ContractRows = _objectSpace.CreateObject(Of ContractRows)()
            _ContractRows.Contracts = _Contract
            _ContractRows.ContractRowsType = eContractRowsType.eFix
            _ContractRows.DateExecution = _RegHead.F_DateExecution
            _ContractRows.Controlling = _RegHead.row_RRFC_Controlling

            _ContractRows.CurrencyName = _RegHead.F_CurrencyName
            _ContractRows.NettoPriceHUF = _RegHead.row_RRFC_Amount

            ' For a non-HUF currency, the DEV price is rounded to two decimals with midpoints away
            ' from zero, e.g. 1 / 8 = 0.125 becomes 0.13. A zero rate leaves the DEV price unset.
            If Not _ContractRows.CurrencyName.ShortName = "HUF" Then
                If Not _RegHead.F_CurrencyRate = 0 Then
                    _ContractRows.NettoPriceDEV = Math.Round(_RegHead.row_RRFC_Amount / _RegHead.F_CurrencyRate, 2, MidpointRounding.AwayFromZero)
                End If
            End If
            _ContractRows.ShortName = _RegHead.row_RRFC_Note
            _ContractRows.UniqueObjects = _RegHead.UniqueObjects
            ' Only the first financial row's VAT is copied, and only when such a row exists.
            If _RegHead.RegistryRowsFinancial.Count > 0 Then
                _ContractRows.VAT = _RegHead.RegistryRowsFinancial(0).VAT
            End If

            _ContractRows.CostHolder = _RegHead.row_RRFC_CostHolder
            _ContractRows.CostPlace = _RegHead.row_RRFC_CostPlace
            _ContractRows.Controlling = _RegHead.row_RRFC_Controlling
            _ContractRows.JobNumberObjects = _RegHead.JobNumberObjects
            ' The quantity is fixed at 1 and the unit is the one flagged DefaultForBusinnes. When
            ' none matches, FindObject gives Nothing and the unit stays empty.
            _ContractRows.QTT = 1
            _ContractRows.Units = _objectSpace.FindObject(Of Units)(CriteriaOperator.Parse("DefaultForBusinnes=True"))

            Dim _RRFC As RegistryRowsFinancialControlling = _objectSpace.CreateObject(Of RegistryRowsFinancialControlling)()
            _RRFC.RegistryHeader = _RegHead
            _RRFC.ContractRows = _ContractRows
            _RRFC.Amount = _RegHead.row_RRFC_Amount
            _RRFC.Controlling = _RegHead.row_RRFC_Controlling
            _RRFC.CostHolder = _RegHead.row_RRFC_CostHolder
            _RRFC.CostPlace = _RegHead.row_RRFC_CostPlace
            _RRFC.Note = _RegHead.row_RRFC_Note
            _RRFC.JobNumberObjects = _RegHead.JobNumberObjects
            _RRFC.UniqueObjects = _RegHead.UniqueObjects
            ' This commit is followed by the frame's refresh action instead of View.Refresh, and
            ' that refresh runs only when the action is enabled.
            _objectSpace.CommitChanges()
        End If

        'Frissítés
        If Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController)().RefreshAction.Enabled Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController)().RefreshAction.DoExecute()
        End If
    End Sub

    ''' <summary>
    ''' This handler has no Handles clause, so it runs only if attached elsewhere.
    ''' </summary>
    Private Sub aRegistryTaskGotoNextStepWithFC_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs)

    End Sub

    Private Sub aRegistryTaskGotoNextStepWithFC_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs)

    End Sub
#End Region

End Class
