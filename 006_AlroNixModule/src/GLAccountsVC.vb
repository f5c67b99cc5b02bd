Imports System.ComponentModel
Imports System.IO
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Data.Filtering
Imports System.Drawing
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp

Public Class GLAccountsVC
    Inherits ViewController

    ''' <summary>
    ''' Reused buffer for rows to delete; cleared at the start of each use.
    ''' </summary>
    Protected selection As New ArrayList

#Region "Component Designer"
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents aToTable_GLAccounts As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFinal_GLAccounts As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aMakeEditable_GLAccounts As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFinalAndNew_GLAccounts As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTableD_GLAccounts As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aBackToRowEdit_GLAccounts As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aImportReceivables As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewPCIDW_GLAccounts As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGetRegistryNumber_GLAccounts As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOpenAccountsPdf As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aPCICheckGLAccounts As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCloneGLAccounts As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreateMixedPCI_GLAccount As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aToTable_GLAccounts_Telephone As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aGenerateOpenClosePCIRecord As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aGenerateOpenClosePCIRecord_Storno As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aRestoreDeletedRecord_GLAccounts As DevExpress.ExpressApp.Actions.SimpleAction

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aBackToRowEdit_GLAccounts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aImportReceivables = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGetRegistryNumber_GLAccounts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCloneGLAccounts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTable_GLAccounts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aMakeEditable_GLAccounts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aFinal_GLAccounts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aFinalAndNew_GLAccounts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTableD_GLAccounts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewPCIDW_GLAccounts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aOpenAccountsPdf = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aPCICheckGLAccounts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCreateMixedPCI_GLAccount = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aToTable_GLAccounts_Telephone = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aGenerateOpenClosePCIRecord = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aGenerateOpenClosePCIRecord_Storno = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aRestoreDeletedRecord_GLAccounts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aBackToRowEdit_GLAccounts
        '
        Me.aBackToRowEdit_GLAccounts.Caption = "Edit row"
        Me.aBackToRowEdit_GLAccounts.Category = "aBackToRowEdit_GLAccounts"
        Me.aBackToRowEdit_GLAccounts.ConfirmationMessage = Nothing
        Me.aBackToRowEdit_GLAccounts.Id = "aBackToRowEdit_GLAccounts"
        Me.aBackToRowEdit_GLAccounts.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aBackToRowEdit_GLAccounts.Shortcut = "F8"
        Me.aBackToRowEdit_GLAccounts.TargetViewId = "GLAccounts_DetailView"
        Me.aBackToRowEdit_GLAccounts.ToolTip = Nothing
        '
        'aImportReceivables
        '
        Me.aImportReceivables.Caption = "Import Receivables"
        Me.aImportReceivables.Category = "ObjectsCreation"
        Me.aImportReceivables.ConfirmationMessage = "Do you want to execute command"
        Me.aImportReceivables.Id = "aImportReceivables"
        Me.aImportReceivables.TargetViewId = "InvoiceHeader_ListView_GLAccount"
        Me.aImportReceivables.ToolTip = Nothing
        '
        'aGetRegistryNumber_GLAccounts
        '
        Me.aGetRegistryNumber_GLAccounts.Caption = "aGetRegistryNumber_GLAccounts"
        Me.aGetRegistryNumber_GLAccounts.Category = "aGetRegistryNumber_GLAccounts"
        Me.aGetRegistryNumber_GLAccounts.ConfirmationMessage = Nothing
        Me.aGetRegistryNumber_GLAccounts.Id = "aGetRegistryNumber_GLAccounts"
        Me.aGetRegistryNumber_GLAccounts.ToolTip = Nothing
        '
        'aCloneGLAccounts
        '
        Me.aCloneGLAccounts.Caption = "Clone GLAccounts"
        Me.aCloneGLAccounts.Category = "ObjectsCreation"
        Me.aCloneGLAccounts.ConfirmationMessage = Nothing
        Me.aCloneGLAccounts.Id = "aCloneGLAccounts"
        Me.aCloneGLAccounts.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCloneGLAccounts.ToolTip = Nothing
        '
        'aToTable_GLAccounts
        '
        Me.aToTable_GLAccounts.Caption = "aToTable"
        Me.aToTable_GLAccounts.Category = "aToTable_GLAccounts"
        Me.aToTable_GLAccounts.ConfirmationMessage = Nothing
        Me.aToTable_GLAccounts.Id = "aToTable_GLAccounts"
        Me.aToTable_GLAccounts.Shortcut = "F6"
        Me.aToTable_GLAccounts.Tag = "row_AmountHUF"
        Me.aToTable_GLAccounts.TargetObjectType = GetType(GLAccounts)
        Me.aToTable_GLAccounts.TargetViewId = "GLAccounts_DetailView"
        Me.aToTable_GLAccounts.ToolTip = Nothing
        '
        'aMakeEditable_GLAccounts
        '
        Me.aMakeEditable_GLAccounts.Caption = "aMakeEditable_GLAccounts"
        Me.aMakeEditable_GLAccounts.Category = "ObjectsCreation"
        Me.aMakeEditable_GLAccounts.ConfirmationMessage = Nothing
        Me.aMakeEditable_GLAccounts.Id = "aMakeEditable_GLAccounts"
        Me.aMakeEditable_GLAccounts.ImageName = "replace2.png"
        Me.aMakeEditable_GLAccounts.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aMakeEditable_GLAccounts.TargetObjectType = GetType(GLAccounts)
        Me.aMakeEditable_GLAccounts.ToolTip = Nothing
        '
        'aFinal_GLAccounts
        '
        Me.aFinal_GLAccounts.Caption = "aFinal_GLAccounts"
        Me.aFinal_GLAccounts.Category = "ObjectsCreation"
        Me.aFinal_GLAccounts.ConfirmationMessage = Nothing
        Me.aFinal_GLAccounts.Id = "aFinal_GLAccounts"
        Me.aFinal_GLAccounts.ImageName = "MenuBar_SaveAndClose"
        Me.aFinal_GLAccounts.TargetObjectType = GetType(GLAccounts)
        Me.aFinal_GLAccounts.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aFinal_GLAccounts.ToolTip = Nothing
        Me.aFinal_GLAccounts.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aFinalAndNew_GLAccounts
        '
        Me.aFinalAndNew_GLAccounts.Caption = "aFinalAndNew_GLAccounts"
        Me.aFinalAndNew_GLAccounts.Category = "ObjectsCreation"
        Me.aFinalAndNew_GLAccounts.ConfirmationMessage = Nothing
        Me.aFinalAndNew_GLAccounts.Id = "aFinalAndNew_GLAccounts"
        Me.aFinalAndNew_GLAccounts.ImageName = "MenuBar_SaveAndNew"
        Me.aFinalAndNew_GLAccounts.TargetObjectType = GetType(GLAccounts)
        Me.aFinalAndNew_GLAccounts.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aFinalAndNew_GLAccounts.ToolTip = Nothing
        Me.aFinalAndNew_GLAccounts.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aToTableD_GLAccounts
        '
        Me.aToTableD_GLAccounts.Caption = "Delete row"
        Me.aToTableD_GLAccounts.Category = "aToTableD_GLAccounts"
        Me.aToTableD_GLAccounts.ConfirmationMessage = Nothing
        Me.aToTableD_GLAccounts.Id = "aToTableD_GLAccounts"
        Me.aToTableD_GLAccounts.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aToTableD_GLAccounts.Shortcut = "F7"
        Me.aToTableD_GLAccounts.TargetObjectType = GetType(GLAccounts)
        Me.aToTableD_GLAccounts.TargetViewId = "GLAccounts_DetailView"
        Me.aToTableD_GLAccounts.ToolTip = Nothing
        '
        'aViewPCIDW_GLAccounts
        '
        Me.aViewPCIDW_GLAccounts.Caption = "View detail"
        Me.aViewPCIDW_GLAccounts.ConfirmationMessage = Nothing
        Me.aViewPCIDW_GLAccounts.Id = "aViewPCIDW_GLAccounts"
        Me.aViewPCIDW_GLAccounts.ImageName = "document_pinned"
        Me.aViewPCIDW_GLAccounts.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewPCIDW_GLAccounts.TargetObjectType = GetType(GLAccounts)
        Me.aViewPCIDW_GLAccounts.TargetViewId = ""
        Me.aViewPCIDW_GLAccounts.ToolTip = Nothing
        '
        'aOpenAccountsPdf
        '
        Me.aOpenAccountsPdf.Caption = "aOpen Accounts Pdf"
        Me.aOpenAccountsPdf.ConfirmationMessage = Nothing
        Me.aOpenAccountsPdf.Id = "aOpenAccountsPdf"
        Me.aOpenAccountsPdf.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aOpenAccountsPdf.TargetObjectType = GetType(GLAccounts)
        Me.aOpenAccountsPdf.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aOpenAccountsPdf.ToolTip = Nothing
        Me.aOpenAccountsPdf.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aPCICheckGLAccounts
        '
        Me.aPCICheckGLAccounts.Caption = "aPCICheck GLAccounts"
        Me.aPCICheckGLAccounts.Category = "RecordEdit"
        Me.aPCICheckGLAccounts.ConfirmationMessage = Nothing
        Me.aPCICheckGLAccounts.Id = "aPCICheckGLAccounts"
        Me.aPCICheckGLAccounts.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aPCICheckGLAccounts.TargetObjectType = GetType(GLAccounts)
        Me.aPCICheckGLAccounts.ToolTip = Nothing
        '
        'aCreateMixedPCI_GLAccount
        '
        Me.aCreateMixedPCI_GLAccount.AcceptButtonCaption = Nothing
        Me.aCreateMixedPCI_GLAccount.CancelButtonCaption = Nothing
        Me.aCreateMixedPCI_GLAccount.Caption = "aCreateMixedPCI_GLAccount"
        Me.aCreateMixedPCI_GLAccount.ConfirmationMessage = Nothing
        Me.aCreateMixedPCI_GLAccount.Id = "aCreateMixedPCI_GLAccount"
        Me.aCreateMixedPCI_GLAccount.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aCreateMixedPCI_GLAccount.TargetObjectType = GetType(GLAccounts)
        Me.aCreateMixedPCI_GLAccount.ToolTip = Nothing
        '
        'aToTable_GLAccounts_Telephone
        '
        Me.aToTable_GLAccounts_Telephone.AcceptButtonCaption = Nothing
        Me.aToTable_GLAccounts_Telephone.CancelButtonCaption = Nothing
        Me.aToTable_GLAccounts_Telephone.Caption = "aToTable_GLAccounts_Telephone"
        Me.aToTable_GLAccounts_Telephone.ConfirmationMessage = Nothing
        Me.aToTable_GLAccounts_Telephone.Id = "aToTable_GLAccounts_Telephone"
        Me.aToTable_GLAccounts_Telephone.TargetObjectType = GetType(GLAccounts)
        Me.aToTable_GLAccounts_Telephone.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aToTable_GLAccounts_Telephone.ToolTip = Nothing
        Me.aToTable_GLAccounts_Telephone.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aGenerateOpenClosePCIRecord
        '
        Me.aGenerateOpenClosePCIRecord.AcceptButtonCaption = Nothing
        Me.aGenerateOpenClosePCIRecord.CancelButtonCaption = Nothing
        Me.aGenerateOpenClosePCIRecord.Caption = "aGenerate Open Close PCIRecord"
        Me.aGenerateOpenClosePCIRecord.ConfirmationMessage = Nothing
        Me.aGenerateOpenClosePCIRecord.Id = "aGenerateOpenClosePCIRecord"
        Me.aGenerateOpenClosePCIRecord.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aGenerateOpenClosePCIRecord.TargetObjectType = GetType(GLAccounts)
        Me.aGenerateOpenClosePCIRecord.ToolTip = Nothing
        '
        'aGenerateOpenClosePCIRecord_Storno
        '
        Me.aGenerateOpenClosePCIRecord_Storno.AcceptButtonCaption = Nothing
        Me.aGenerateOpenClosePCIRecord_Storno.CancelButtonCaption = Nothing
        Me.aGenerateOpenClosePCIRecord_Storno.Caption = "aGenerateOpenClosePCIRecord_Storno"
        Me.aGenerateOpenClosePCIRecord_Storno.ConfirmationMessage = Nothing
        Me.aGenerateOpenClosePCIRecord_Storno.Id = "aGenerateOpenClosePCIRecord_Storno"
        Me.aGenerateOpenClosePCIRecord_Storno.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aGenerateOpenClosePCIRecord_Storno.TargetObjectType = GetType(GLAccounts)
        Me.aGenerateOpenClosePCIRecord_Storno.ToolTip = Nothing
        '
        'aRestoreDeletedRecord_GLAccounts
        '
        Me.aRestoreDeletedRecord_GLAccounts.Caption = "aRestoreDeletedRecord_GLAccounts"
        Me.aRestoreDeletedRecord_GLAccounts.ConfirmationMessage = "Are you sure ?"
        Me.aRestoreDeletedRecord_GLAccounts.Id = "aRestoreDeletedRecord_GLAccounts"
        Me.aRestoreDeletedRecord_GLAccounts.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aRestoreDeletedRecord_GLAccounts.TargetObjectType = GetType(GLAccounts)
        Me.aRestoreDeletedRecord_GLAccounts.TargetViewId = "GLAccounts_ListView_Deleted"
        Me.aRestoreDeletedRecord_GLAccounts.ToolTip = Nothing

    End Sub

#End Region

    Public Sub New()
        ' This call is required by the Windows.Forms Form Designer.
        InitializeComponent()
        ' Register controls' Components in the Components container to make their Actions available to end-users and the Action Model.
        RegisterActions(components)
    End Sub


    Public Sub DisableAll()
        ' All actions use the same empty key in Active, so each call overwrites the previous state
        ' instead of stacking with it, and the last call wins.
        Me.Frame.GetController(Of GLAccountsVC).aMakeEditable_GLAccounts.Active.SetItemValue("", False)
        Me.Frame.GetController(Of GLAccountsVC).aToTable_GLAccounts.Active.SetItemValue("", False)
        Me.Frame.GetController(Of GLAccountsVC).aToTableD_GLAccounts.Active.SetItemValue("", False)
        Me.Frame.GetController(Of GLAccountsVC).aBackToRowEdit_GLAccounts.Active.SetItemValue("", False)
        Me.Frame.GetController(Of GLAccountsVC).aFinal_GLAccounts.Active.SetItemValue("", False)
        Me.Frame.GetController(Of GLAccountsVC).aFinalAndNew_GLAccounts.Active.SetItemValue("", False)
        Me.Frame.GetController(Of GLAccountsVC).aViewPCIDW_GLAccounts.Active.SetItemValue("", False)

        Me.Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
        Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
        Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
        Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)


    End Sub
    Protected Overrides Sub OnActivated()


        MyBase.OnActivated()
        Me.Frame.GetController(Of GLAccountsVC).aGetRegistryNumber_GLAccounts.Active.SetItemValue("", False)
        Me.Frame.GetController(Of GLAccountsVC).aPCICheckGLAccounts.Active.SetItemValue("", False)
        Me.Frame.GetController(Of GLAccountsVC).aCloneGLAccounts.Active.SetItemValue("", False)


        ' Every action is switched off first, then only those allowed by the document state are
        ' switched back on; reversed documents keep everything off.
        If Me.View.Id = "GLAccounts_DetailView" Then
            Dim row As GLRows
            DisableAll()
            Dim _GLAccounts As GLAccounts = TryCast(Me.View.SelectedObjects(0), GLAccounts)
            ' The handler is removed again in OnDeactivated; without that the document would keep
            ' a reference to this controller.
            AddHandler _GLAccounts.Changed, AddressOf GLAccounts_Changed
            ' The header's entry fields are prefilled from the first row only.
            For Each row In _GLAccounts.GLRows
                _GLAccounts.row_ConnectInfo = row.ConnectInfo
                _GLAccounts.row_Customer = row.Customer
                _GLAccounts.row_DateVAT = row.DateVAT

                Exit For
            Next
            If _GLAccounts Is Nothing Then Exit Sub
            If _GLAccounts.IsEditable = True And _GLAccounts.IsStorno = False Then

                Me.Frame.GetController(Of ModificationsController).Active.SetItemValue("", True)
                Me.Frame.GetController(Of GLAccountsVC).aToTable_GLAccounts.Active.SetItemValue("", True)
                Me.Frame.GetController(Of GLAccountsVC).aToTableD_GLAccounts.Active.SetItemValue("", True)
                Me.Frame.GetController(Of GLAccountsVC).aBackToRowEdit_GLAccounts.Active.SetItemValue("", True)
                Me.Frame.GetController(Of GLAccountsVC).aFinal_GLAccounts.Active.SetItemValue("", True)
                Me.Frame.GetController(Of GLAccountsVC).aFinalAndNew_GLAccounts.Active.SetItemValue("", True)
                If _GLAccounts.RegistryNumber = "" Then Me.Frame.GetController(Of GLAccountsVC).aGetRegistryNumber_GLAccounts.Active.SetItemValue("", True)
            ElseIf _GLAccounts.IsEditable = False And _GLAccounts.IsStorno = False Then
                Me.Frame.GetController(Of GLAccountsVC).aMakeEditable_GLAccounts.Active.SetItemValue("", True)
                Me.Frame.GetController(Of GLAccountsVC).aGetRegistryNumber_GLAccounts.Active.SetItemValue("", False)
            End If

        End If

        If Me.View.Id = "GLAccounts_ListView_Editable" Then
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of GLAccountsVC).aMakeEditable_GLAccounts.Active.SetItemValue("", False)
        End If

        If Me.View.Id = "Daltenia_GLAccounts_ListView" Or Me.View.Id = "Corner_GLAccounts_ListView" Then
            Me.Frame.GetController(Of GLAccountsVC).aMakeEditable_GLAccounts.Active.SetItemValue("", False)
        End If

        If Me.View.Id = "GLAccounts_ListView" Then

            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of GLAccountsVC).aViewPCIDW_GLAccounts.Active.SetItemValue("", True)
            Me.Frame.GetController(Of GLAccountsVC).aPCICheckGLAccounts.Active.SetItemValue("", True)
            Me.Frame.GetController(Of GLAccountsVC).aCloneGLAccounts.Active.SetItemValue("", True)
        End If

        If Me.View.Id Like "GLHeader_GLRows_ListView_Accounts" Then
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ' SelectDeleted makes the underlying XPCollection list records whose GCRecord is set, so
        ' deferred-deleted documents appear in this view.
        If Me.View.Id = "GLAccounts_ListView_Deleted" Then
            Me.Frame.GetController(Of GLAccountsVC).aMakeEditable_GLAccounts.Active.SetItemValue("", False)
            If TypeOf Me.View Is ListView Then
                If Not TryCast(Me.View, ListView).CollectionSource Is Nothing Then
                    If Not TryCast(Me.View, ListView).CollectionSource.Collection Is Nothing Then
                        If TypeOf TryCast(Me.View, ListView).CollectionSource.Collection Is ProxyCollection Then
                            If Not TryCast(TryCast(Me.View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection Is Nothing Then
                                If TypeOf TryCast(TryCast(Me.View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection Is XPCollection Then
                                    TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection, XPCollection).SelectDeleted = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If


    End Sub

    Protected Overrides Sub OnDeactivated()

        MyBase.OnDeactivated()
        ' Actions and standard controllers are switched back on here because the frame and its
        ' controllers are reused by the next view.
        Me.Frame.GetController(Of GLAccountsVC).aMakeEditable_GLAccounts.Active.SetItemValue("", True)
        Me.Frame.GetController(Of GLAccountsVC).aToTable_GLAccounts.Active.SetItemValue("", True)
        Me.Frame.GetController(Of GLAccountsVC).aToTableD_GLAccounts.Active.SetItemValue("", True)
        Me.Frame.GetController(Of GLAccountsVC).aBackToRowEdit_GLAccounts.Active.SetItemValue("", True)
        Me.Frame.GetController(Of GLAccountsVC).aFinal_GLAccounts.Active.SetItemValue("", True)
        Me.Frame.GetController(Of GLAccountsVC).aFinalAndNew_GLAccounts.Active.SetItemValue("", True)

        Me.Frame.GetController(Of ModificationsController).Active.SetItemValue("", True)
        Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
        Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
        Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)


        Me.Frame.GetController(Of GLAccountsVC).aCloneGLAccounts.Active.SetItemValue("", False)

        If Me.View.Id = "GLAccounts_DetailView" Then
            Dim _GLAccounts As GLAccounts = TryCast(Me.View.SelectedObjects(0), GLAccounts)
            RemoveHandler _GLAccounts.Changed, AddressOf GLAccounts_Changed
        End If


    End Sub


    ''' <summary>
    ''' Changing CurrencyRate copies it into CurrencyRateVAT, so a separate VAT rate has to be
    ''' entered after the rate. Example: setting rate 400 replaces a VAT rate of 410 with 400.
    ''' </summary>
    Sub GLAccounts_Changed(ByVal sender As Object, ByVal e As ObjectChangeEventArgs)

        If e.PropertyName = "CurrencyRate" Then
            Dim _GLAccounts As GLAccounts = TryCast(sender, GLAccounts)
            _GLAccounts.CurrencyRateVAT = e.NewValue
        End If

    End Sub

    Private Sub aToTable_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable_GLAccounts.Execute

        Dim _objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _GLAccounts As GLAccounts = TryCast(Me.View.SelectedObjects(0), GLAccounts)
        ' This is the same selected object as _GLAccounts, seen through its GLHeader base, so the
        ' row_ fields read and written below are on the document itself.
        Dim _GLHeader As GLHeader = TryCast(Me.View.SelectedObjects(0), GLHeader)

        Dim _GLRows As GLRows
        Dim _AmountNettoHUF As Double = 0
        Dim _AmountNettoDEV As Double = 0
        Dim _AmountBruttoHUF As Double = 0
        Dim _AmountVatHUF As Double = 0
        Dim _AmountVatDEV As Double = 0
        Dim _AmountBruttoDEV As Double
        ' One GUID is passed to both the net row and the VAT row so the two rows are posted as one
        ' transaction.
        Dim _TransactionGUID As Guid = Guid.NewGuid()

        If Not _GLAccounts Is Nothing Then

            ' Receivables credit the account entered on the row and debit the partner's outgoing
            ' account; payables debit the row account and credit the partner's incoming account.
            If _GLAccounts.PartnerType = ePartnerType.eReceivables Then
                _GLAccounts.PartnerType = ePartnerType.eReceivables
                _GLHeader.row_CreditChartOfAccounts = _GLAccounts.row_ChartOfAccounts
                _GLHeader.row_DebitChartOfAccounts = _GLAccounts.Customers.CustomersGLParameters.GetChartOfAccounts(_GLAccounts.DateExecution.Year, eVATMode.eOut)
            Else
                _GLAccounts.PartnerType = ePartnerType.ePayabels
                _GLHeader.row_CreditChartOfAccounts = _GLAccounts.Customers.CustomersGLParameters.GetChartOfAccounts(_GLAccounts.DateExecution.Year, eVATMode.eIn)
                _GLHeader.row_DebitChartOfAccounts = _GLAccounts.row_ChartOfAccounts
            End If

            If _GLHeader.CurrencyName.ShortName = "HUF" Then
                _AmountBruttoHUF = _GLHeader.row_AmountHUF
                If Not _GLAccounts.row_VAT Is Nothing Then
                    If _GLAccounts.row_VAT.InversState = True Then
                        ' Inverse (reverse-charge) VAT: the entered amount is treated as net and
                        ' VAT is added on top. Example: 10000 at InversKeyValue 0.27 gives VAT
                        ' 2700, net 10000, gross 12700.
                        _AmountVatHUF = Math.Round(_AmountBruttoHUF * _GLHeader.row_VAT.InversKeyValue, 0, MidpointRounding.AwayFromZero)
                        _AmountNettoHUF = _AmountBruttoHUF
                        _AmountBruttoHUF = _AmountNettoHUF + _AmountVatHUF
                    Else
                        ' Normal VAT is extracted from a gross amount, rounded to whole forint.
                        ' Example: 12700 at KeyValue 0.27 gives 12700 / 1.27 * 0.27 = 2700 VAT and
                        ' 10000 net.
                        _AmountVatHUF = Math.Round(_AmountBruttoHUF / (1 + _GLHeader.row_VAT.KeyValue) * _GLHeader.row_VAT.KeyValue, 0, MidpointRounding.AwayFromZero)
                        _AmountNettoHUF = _AmountBruttoHUF - _AmountVatHUF
                    End If
                Else
                    _AmountVatHUF = 0
                    _AmountNettoHUF = _AmountBruttoHUF - _AmountVatHUF
                End If
            Else
                _AmountBruttoDEV = _GLHeader.row_AmountDEV
                If Not _GLAccounts.row_VAT Is Nothing Then
                    If _GLAccounts.row_VAT.InversState = True Then
                        ' Foreign-currency amounts are rounded to 2 decimals, not to whole units
                        ' as in the forint branch.
                        _AmountVatDEV = Math.Round(_AmountBruttoDEV * _GLHeader.row_VAT.InversKeyValue, 2, MidpointRounding.AwayFromZero)
                        _AmountNettoDEV = _AmountBruttoDEV
                        _AmountBruttoDEV = _AmountNettoDEV + _AmountVatDEV
                    Else
                        _AmountVatDEV = Math.Round(_AmountBruttoDEV / (1 + _GLHeader.row_VAT.KeyValue) * _GLHeader.row_VAT.KeyValue, 2, MidpointRounding.AwayFromZero)
                        _AmountNettoDEV = _AmountBruttoDEV - _AmountVatDEV
                    End If
                Else
                    _AmountVatDEV = 0
                    _AmountNettoDEV = _AmountBruttoDEV - _AmountVatDEV

                End If
                ' VAT is converted at CurrencyRateVAT but net at CurrencyRate, and gross is the
                ' sum of the two rounded parts so net + VAT always equals gross in forint.
                ' Example: 127.00 at 0.27 gives 27.00 VAT and 100.00 net; at VAT rate 410 and rate
                ' 400 that is 11070 + 40000 = 51070.
                _AmountVatHUF = Math.Round(_AmountVatDEV * _GLAccounts.CurrencyRateVAT, 0, MidpointRounding.AwayFromZero)
                _AmountNettoHUF = Math.Round(_AmountNettoDEV * _GLHeader.CurrencyRate, 0, MidpointRounding.AwayFromZero)
                _AmountBruttoHUF = _AmountNettoHUF + _AmountVatHUF
            End If

            _GLRows = _objectspace.CreateObject(Of GLRows)()

            _GLRows.PartnerType = _GLAccounts.PartnerType
            If _GLRows.PartnerType = ePartnerType.eReceivables Then
                _GLRows.DebitAmountHUF = _AmountNettoHUF
                _GLRows.DebitAmountDEV = _AmountNettoDEV
            Else
                _GLRows.CreditAmountHUF = _AmountNettoHUF
                _GLRows.CreditAmountDEV = _AmountNettoDEV
            End If

            _GLRows.AddGLRows(_GLHeader, _GLHeader.row_DebitChartOfAccounts, _GLHeader.row_CreditChartOfAccounts, _AmountNettoDEV, _
                             _AmountNettoHUF, _GLHeader.row_LiquidAssets, _GLAccounts.Customers, _GLHeader.row_DateVAT, _GLHeader.row_VAT, _GLHeader.row_NoteRows, _GLHeader.row_UniqueObjects, _GLHeader.row_Controlling, _GLHeader.row_JobNumberObjects, _GLHeader.row_CostPlace, _GLHeader.row_CostHolder, _GLHeader.row_ConnectInfo, eGLRowsTypeVAT.eNettoRow, _TransactionGUID, eTransactionType.eNotSet, eCashType.ePartner, _GLAccounts.PartnerType)

            ' The header's row_ account fields are overwritten here for the VAT row, so after this
            ' action they hold the VAT row's accounts rather than the net row's.
            If Not _GLAccounts.row_VAT Is Nothing Then
                If Not _GLAccounts.row_VAT Is Nothing Then
                    If _GLAccounts.PartnerType = ePartnerType.eReceivables Then
                        _GLHeader.row_CreditChartOfAccounts = _GLAccounts.row_VAT.GetChartOfAccounts(_GLAccounts.DateExecution.Year, eVATMode.eOut)
                        _GLHeader.row_DebitChartOfAccounts = _GLAccounts.Customers.CustomersGLParameters.GetChartOfAccounts(_GLAccounts.DateExecution.Year, eVATMode.eOut)
                    Else
                        _GLHeader.row_CreditChartOfAccounts = _GLAccounts.Customers.CustomersGLParameters.GetChartOfAccounts(_GLAccounts.DateExecution.Year, eVATMode.eIn)
                        _GLHeader.row_DebitChartOfAccounts = _GLAccounts.row_VAT.GetChartOfAccounts(_GLAccounts.DateExecution.Year, eVATMode.eIn)
                    End If
                End If

                ' For payables with inverse VAT the VAT row is booked between the VAT incoming and
                ' outgoing accounts instead of against the partner; receivables keep the accounts
                ' set just above.
                If _GLAccounts.row_VAT.InversState = True Then
                    If _GLAccounts.PartnerType = ePartnerType.eReceivables Then
                    Else
                        _GLHeader.row_CreditChartOfAccounts = _GLAccounts.row_VAT.GetChartOfAccounts(_GLAccounts.DateExecution.Year, eVATMode.eOut)
                        _GLHeader.row_DebitChartOfAccounts = _GLAccounts.row_VAT.GetChartOfAccounts(_GLAccounts.DateExecution.Year, eVATMode.eIn)
                    End If
                End If

                _GLRows = _objectspace.CreateObject(Of GLRows)()
                _GLRows.PartnerType = _GLAccounts.PartnerType
                If _GLRows.PartnerType = ePartnerType.eReceivables Then
                    _GLRows.DebitAmountHUF = _AmountVatHUF
                    _GLRows.DebitAmountDEV = _AmountVatDEV
                Else
                    _GLRows.CreditAmountHUF = _AmountVatHUF
                    _GLRows.CreditAmountDEV = _AmountVatDEV
                End If
                _GLRows.AddGLRows(_GLHeader, _GLHeader.row_DebitChartOfAccounts, _GLHeader.row_CreditChartOfAccounts, _AmountVatDEV, _
                             _AmountVatHUF, _GLHeader.row_LiquidAssets, _GLAccounts.Customers, _GLHeader.row_DateVAT, _GLHeader.row_VAT, _GLHeader.row_NoteRows, _GLHeader.row_UniqueObjects, _GLHeader.row_Controlling, _GLHeader.row_JobNumberObjects, _GLHeader.row_CostPlace, _GLHeader.row_CostHolder, _GLHeader.row_ConnectInfo, eGLRowsTypeVAT.eVATRow, _TransactionGUID, eTransactionType.eNotSet, eCashType.ePartner, _GLAccounts.PartnerType)

            End If
            _objectspace.CommitChanges()
            ' After saving, focus moves to the editor named by FocusItem in the model of the
            ' action that ran; only the first action with a matching Id is used.
            For Each _actionModel As IModelAction In Application.Model.ActionDesign.Actions
                If _actionModel.Id = e.Action.Id Then
                    Dim _myActionExtender As IModelActionExtender = TryCast(_actionModel, IModelActionExtender)
                    If _myActionExtender IsNot Nothing Then
                        If Not String.IsNullOrEmpty(_myActionExtender.FocusItem) Then
                            Dim _detailView As DetailView = TryCast(Me.View, DetailView)
                            Dim viewItem As ViewItem = _detailView.FindItem(_myActionExtender.FocusItem)
                            If viewItem IsNot Nothing Then
                                viewItem.Control.Focus()
                            End If
                        End If
                    End If
                    Exit For
                End If
            Next
            Me.View.Refresh()
        End If
    End Sub

    Private Sub aFinal_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinal_GLAccounts.Execute
        'GLAccounts Header FINAL

        GLAccounts_Final(e)
        Me.View.Close(False)


    End Sub

    Private Sub aMakeEditable_GLAccounts_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aMakeEditable_GLAccounts.Execute

        'óvatosan !!!!

        Dim _objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' The detail view opened afterwards uses a fresh object space so it reloads the committed
        ' document and the controller re-evaluates which actions are shown.
        Dim _objectspace_demo As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _reload As Boolean = False
        Dim _GLAccounts As GLAccounts = CType(Me.View.SelectedObjects(0), GLAccounts)
        If Not _GLAccounts Is Nothing Then
            ' Receivables become editable only when not imported from an invoice; payables stay
            ' locked while an imported registry header is linked and IsRegistry is false.
            If _GLAccounts.PartnerType = ePartnerType.eReceivables Then If _GLAccounts.ImportedInvoice Is Nothing Then _GLAccounts.IsEditable = True
            If _GLAccounts.PartnerType = ePartnerType.ePayabels Then
                If Not _GLAccounts.ImportedRegistryHeader Is Nothing And _GLAccounts.IsRegistry = False Then
                Else
                    _GLAccounts.IsEditable = True
                End If
            End If
            _objectspace.CommitChanges()
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_objectspace_demo, "GLAccounts_DetailView", True, _objectspace_demo.GetObject(Of GLAccounts)(_GLAccounts))
        End If


    End Sub


    Private Sub aFinalAndNew_GLAccounts_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinalAndNew_GLAccounts.Execute

        GLAccounts_Final(e)

        Dim _GLAccounts As GLAccounts = TryCast(Me.View.SelectedObjects(0), GLAccounts)
        Dim _objectspace_demo As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _NewGLAccounts As GLAccounts = _objectspace_demo.CreateObject(Of GLAccounts)()

        ' The new document opens in the same window and view model as the current one and inherits
        ' only its partner type.
        If Not _GLAccounts Is Nothing Then _NewGLAccounts.PartnerType = _GLAccounts.PartnerType
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(_objectspace_demo, _
        TryCast(Me.View.Model, IModelDetailView).Id, True, _NewGLAccounts)
        e.ShowViewParameters.TargetWindow = TargetWindow.Current

    End Sub

    Private Sub GLAccounts_Final(ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs)

        Dim _objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UOW1 As New DevExpress.Xpo.UnitOfWork(_objectspace.Session.DataLayer)
        Dim _RegistryHeader As RegistryHeader = Nothing
        Dim _GLRows As GLRows

        If Me.View.SelectedObjects.Count > 0 Then
            Dim _GLAccounts As GLAccounts = TryCast(e.SelectedObjects(0), GLAccounts)


            For Each _GLAccounts In e.SelectedObjects
                ' A foreign-currency document cannot be finalized with a rate of 1 or less;
                ' payables also need a VAT rate above 1.
                If _GLAccounts.CurrencyName.ShortName <> "HUF" Then
                    If _GLAccounts.CurrencyRate <= 1 Then
                        Throw New Exception("*Nincs megadva az árfolyam !")
                    End If
                    If _GLAccounts.PartnerType = ePartnerType.ePayabels Then
                        If _GLAccounts.CurrencyRateVAT <= 1 Then
                            Throw New Exception("*Nincs megadva az ÁFA árfolyam !")
                        End If
                    End If
                End If
                ' A document with no rows cannot be finalized.
                If _GLAccounts.GLRows.Count <= 0 Then
                    Throw New Exception("*Nincs rögzített sor !")
                End If
                _GLAccounts.IsEditable = False
                For Each _GLRows In _GLAccounts.GLRows
                    _GLRows.ConnectInfo = _GLAccounts.row_ConnectInfo
                    _GLRows.DateVAT = _GLAccounts.row_DateVAT

                    ' Forint amounts are recomputed from the currency amount at finalization: rate
                    ' and amount are each rounded to 2 decimals, then the product to whole forint.
                    ' Example: rate 395.456 becomes 395.46; 100.00 * 395.46 = 39546.
                    If _GLRows.GLHeader.CurrencyName.ShortName <> "HUF" Then
                        ' Only payables convert VAT rows at CurrencyRateVAT; receivables convert
                        ' every row at CurrencyRate.
                        If _GLAccounts.PartnerType = ePartnerType.ePayabels Then
                            If _GLRows.GLRowsTypeVAT <> eGLRowsTypeVAT.eVATRow Then _GLRows.AmountHUF = Math.Round(Math.Round(_GLAccounts.CurrencyRate, 2, MidpointRounding.AwayFromZero) * Math.Round(_GLRows.AmountDEV, 2, MidpointRounding.AwayFromZero), 0, MidpointRounding.AwayFromZero)
                            If _GLRows.GLRowsTypeVAT = eGLRowsTypeVAT.eVATRow Then _GLRows.AmountHUF = Math.Round(Math.Round(_GLAccounts.CurrencyRateVAT, 2, MidpointRounding.AwayFromZero) * Math.Round(_GLRows.AmountDEV, 2, MidpointRounding.AwayFromZero), 0, MidpointRounding.AwayFromZero)
                        Else
                            _GLRows.AmountHUF = Math.Round(Math.Round(_GLAccounts.CurrencyRate, 2, MidpointRounding.AwayFromZero) * Math.Round(_GLRows.AmountDEV, 2, MidpointRounding.AwayFromZero), 0, MidpointRounding.AwayFromZero)
                        End If
                    End If
                Next

                _GLAccounts.RecalculateTotal()
                ' An existing imported registry header is passed on to CreateRegistry; its
                ' returned header links back to this document and supplies the registry number.
                If _GLAccounts.IsRegistry = True Then
                    If Not _GLAccounts.ImportedRegistryHeader Is Nothing Then
                        _RegistryHeader = _GLAccounts.ImportedRegistryHeader
                    End If
                    _RegistryHeader = _GLAccounts.CreateRegistry(_objectspace, _RegistryHeader)
                    If _RegistryHeader Is Nothing Then
                    Else
                        _GLAccounts.RegistryNumber = _RegistryHeader.RegistryNumber
                        _GLAccounts.ImportedRegistryHeader = _RegistryHeader
                        _RegistryHeader.F_GLAccounts = _GLAccounts
                    End If
                End If
                ' Documents paid in cash also get a settling GLMixed document, rebuilt on every
                ' finalization.
                If _GLAccounts.IsControlling_InCash = True Then
                    Update_InCash_Mixed(_objectspace, _GLAccounts)
                End If
                ' ReconfigurePCI works through a separate unit of work on the same data layer, so
                ' this document has to be committed first or its rows are not seen.
                _objectspace.CommitChanges()
                GLFunctions.ReconfigurePCI(_UOW1, _GLAccounts.CustomersFrom, _GLAccounts.Customers, _GLAccounts.PartnerType, _GLAccounts.ConnectInfo)
            Next

            _objectspace.CommitChanges()


        End If
    End Sub

    Private Sub Update_InCash_Mixed(ByVal _ocur As XPObjectSpace, ByVal _GLAccounts As GLAccounts)
        Dim _GLMixed As GLMixed = _ocur.CreateObject(Of GLMixed)()
        Dim _GLRows As GLRows = Nothing
        Dim _InCash As ChartOfAccounts = Nothing
        Dim _OnAdvance As ChartOfAccounts = Nothing

        ' The earlier settling document and its rows are deleted first, so finalizing the same
        ' document again does not leave a second settlement.
        If Not _GLAccounts.GLMixed_InCash Is Nothing Then
            _ocur.Delete(_GLAccounts.GLMixed_InCash.GLRows)
            _ocur.Delete(_GLAccounts.GLMixed_InCash)
        End If

        _GLMixed.DateCreated = _GLAccounts.DateCreated

        _GLMixed.CustomersFrom = _GLAccounts.CustomersFrom
        _GLMixed.DateExecution = _GLAccounts.DateExecution
        ' The settling document is told apart from its source by the "#PAY" suffix on the same
        ' document number.
        _GLMixed.DocumentNumber = _GLAccounts.DocumentNumber + "#PAY"
        _GLMixed.IsEditable = False
        _GLMixed.DatePayment = _GLAccounts.DatePayment

        _GLRows = _ocur.CreateObject(Of GLRows)()
        _GLRows.GLHeader = _GLMixed
        _GLRows.AmountHUF = _GLAccounts.AmountHUFBrutto
        _GLRows.AmountDEV = _GLAccounts.AmountDEVBrutto
        _GLRows.Customer = _GLAccounts.Customers
        _GLRows.ConnectInfo = _GLAccounts.ConnectInfo
        _GLRows.PartnerType = _GLAccounts.PartnerType

        ' Receivables debit the cash account from Controlling_InCash and credit the partner's
        ' outgoing account; payables debit the partner's incoming account and credit the cash
        ' account. The whole gross amount goes on one row.
        If _GLAccounts.PartnerType = ePartnerType.eReceivables Then
            _OnAdvance = _GLAccounts.Customers.CustomersGLParameters.GetChartOfAccounts(_GLAccounts.DateExecution.Year, eVATMode.eOut)
            _InCash = _GLAccounts.Controlling_InCash.GetChartOfAccounts(_GLAccounts.DateExecution.Year, False)

            _GLRows.InAmountHUF = _GLRows.AmountHUF
            _GLRows.InAmountDEV = _GLRows.AmountDEV

        ElseIf _GLAccounts.PartnerType = ePartnerType.ePayabels Then

            _InCash = _GLAccounts.Customers.CustomersGLParameters.GetChartOfAccounts(_GLAccounts.DateExecution.Year, eVATMode.eIn)
            _OnAdvance = _GLAccounts.Controlling_InCash.GetChartOfAccounts(_GLAccounts.DateExecution.Year, False)

            _GLRows.OutAmountHUF = _GLRows.AmountHUF
            _GLRows.OutAmountDEV = _GLRows.AmountDEV

        End If
        _GLRows.DebitChartOfAccounts = _InCash
        _GLRows.CreditChartOfAccounts = _OnAdvance

        _GLAccounts.GLMixed_InCash = _GLMixed
    End Sub

    Private Sub aToTableD_GLAccounts_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTableD_GLAccounts.Execute

        Dim _GLAccounts As GLAccounts = TryCast(Me.View.SelectedObjects(0), GLAccounts)
        Dim _PropertyEditor As ListPropertyEditor
        Dim _GLRows As GLRows
        Dim _objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        _PropertyEditor = CType(TryCast(Me.View, DetailView).FindItem("GLRows"), ListPropertyEditor)
        _GLRows = TryCast(_PropertyEditor.ListView.CurrentObject, GLRows)
        Dim i As Long

        If Not _GLRows Is Nothing Then
            ' Every row sharing this GLRowsGUID is removed together, so a net row and its VAT row
            ' are deleted as one entry.
            Dim _GLRowsGUID As Guid = _GLRows.GLRowsGUID

            selection.Clear()

            For Each _GLRows In _GLAccounts.GLRows
                If _GLRows.GLRowsGUID = _GLRowsGUID Then
                    selection.Add(_GLRows)
                End If
            Next


            ' Rows are collected first and deleted afterwards, because deleting while enumerating
            ' GLRows would change the collection being walked.
            For i = 0 To selection.Count - 1
                _GLRows = TryCast(selection(i), GLRows)
                _GLRows.Delete()
            Next
            _objectspace.CommitChanges()
            Me.View.Refresh()

        End If


    End Sub

    Private Sub aImportReceivables_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aImportReceivables.Execute
        Dim _objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        For Each _InvoiceHeader As InvoiceHeader In Me.View.SelectedObjects
            ' True also searches objects created but not yet committed in this object space; a
            ' matching row means the invoice has already been posted.
            Dim _GLRows As GLRows = _objectspace.FindObject(Of GLRows)(CriteriaOperator.Parse("GLHeader.CustomersFrom=? and Customers=? and GLHeader.DocumentNumber=? and PartnerType=0", _InvoiceHeader.CustomersFrom, _InvoiceHeader.Customers, _InvoiceHeader.DocumentNumber), True)
            Dim _GLAccounts As GLAccounts
            If _GLRows Is Nothing Then
                _GLAccounts = _objectspace.CreateObject(Of GLAccounts)()
                Dim _VAT As InvoiceVATRows
                For Each _VAT In _InvoiceHeader.InvoiceVATRows
                Next
                ' Invoice rows are grouped by analytic dimensions, with net per group = (list -
                ' discount) * quantity. Example: list 1000, discount 100, quantity 3 gives 2700.
                Dim _rows = From invoice In New XPQuery(Of InvoiceRows)(_objectspace.Session) _
               Where invoice.InvoiceHeader.Oid = _InvoiceHeader.Oid _
               Group invoice By _group = New With {Key .Controlling = invoice.Controlling, Key .CostHolder = invoice.CostHolder, Key .UniqueObjects = invoice.UniqueObjects, Key .JobNumberObjects = invoice.JobNumberObjects, Key .ChartOfAccounts = invoice.Controlling.ChartOfAccounts} Into g = Group _
               Select New With {.Controlling = _group.Controlling, .CostHolder = _group.CostHolder, .UniqueObjects = _group.UniqueObjects, .JobNumberObjects = _group.JobNumberObjects, .AmountNettoHUF = g.Sum(Function(inv) (inv.ListPriceHUF - inv.DiscountPriceHUF) * inv.QTT), .AmountNettoDEV = g.Sum(Function(inv) (inv.ListPriceDEV - inv.DiscountPriceDEV) * inv.QTT)}


                For Each ch In _rows

                Next
            End If
        Next

    End Sub

    Private Sub aBackToRowEdit_GLAccounts_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBackToRowEdit_GLAccounts.Execute

        Dim _objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)


        Dim _GLAccounts As GLAccounts = TryCast(Me.View.SelectedObjects(0), GLAccounts)
        Dim _PropertyEditor As ListPropertyEditor
        Dim _GLRows As GLRows
        _PropertyEditor = CType(TryCast(Me.View, DetailView).FindItem("GLRows"), ListPropertyEditor)
        _GLRows = TryCast(_PropertyEditor.ListView.CurrentObject, GLRows)

        If Not _GLRows Is Nothing Then
            Dim _GLRowsGUID As Guid = _GLRows.GLRowsGUID
            ' The entry fields are refilled from the net row of the group (GLRowsTypeVAT 0);
            ' amounts come from summing every row of the group.
            _GLRows = _objectspace.FindObject(Of GLRows)(CriteriaOperator.Parse("GLRowsGUID=? and GLRowsTypeVAT=0", _GLRowsGUID))
            If Not _GLRows Is Nothing Then

                ' Payables take the account from the debit side and receivables from the credit
                ' side, the reverse of how aToTable_Execute placed them.
                If _GLRows.PartnerType = ePartnerType.ePayabels Then
                    _GLAccounts.row_ChartOfAccounts = _GLRows.DebitChartOfAccounts
                Else
                    _GLAccounts.row_ChartOfAccounts = _GLRows.CreditChartOfAccounts
                End If

                _GLAccounts.row_UniqueObjects = _GLRows.UniqueObjects
                _GLAccounts.row_CostHolder = _GLRows.CostHolder
                _GLAccounts.row_CostPlace = _GLRows.CostPlace
                _GLAccounts.row_Controlling = _GLRows.Controlling
                _GLAccounts.row_NoteRows = _GLRows.NoteRows
                _GLAccounts.row_VAT = _GLRows.VAT
                _GLAccounts.row_ConnectInfo = _GLAccounts.ConnectInfo


                Dim _collection As XPCollection(Of GLRows) = New XPCollection(Of GLRows)(_objectspace.Session, CriteriaOperator.Parse("GLRowsGUID=?", _GLRowsGUID))
                _GLAccounts.row_AmountDEV = 0
                _GLAccounts.row_AmountHUF = 0
                ' Summing net and VAT rows restores the gross amount. Example: net 10000 plus VAT
                ' 2700 puts 12700 back into row_AmountHUF.
                For Each _GLRows In _collection
                    _GLAccounts.row_AmountDEV += _GLRows.AmountDEV
                Next
                For Each _GLRows In _collection
                    _GLAccounts.row_AmountHUF += _GLRows.AmountHUF
                Next

                Me.View.Refresh()
                Exit Sub
            End If
        End If


    End Sub

    Private Sub aViewPCIDW_GLAccounts_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewPCIDW_GLAccounts.Execute

        Dim _objectspace_demo As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _GLAccounts As GLAccounts = TryCast(Me.View.SelectedObjects(0), GLAccounts)

        If Not _GLAccounts Is Nothing Then ViewPDCI.ViewPDCIDetail(_objectspace_demo, Me.Application, e, _GLAccounts.CustomersFrom, _GLAccounts.Customers, _GLAccounts.PartnerType, _GLAccounts.DocumentNumber)

    End Sub

    Private Sub aGetRegistryNumber_GLAccounts_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGetRegistryNumber_GLAccounts.Execute
        Dim _objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        Dim _GLAccount As GLAccounts = TryCast(Me.View.SelectedObjects(0), GLAccounts)
        Dim _RegistryHeader As RegistryHeader = Nothing

        If Not _GLAccount Is Nothing Then
            If _GLAccount.RegistryNumber = "" Then
                _GLAccount.RecalculateTotal()
                ' A registry entry is only created when the recalculated forint gross is not zero.
                If _GLAccount.AmountHUFBrutto <> 0 Then
                    _RegistryHeader = _GLAccount.CreateRegistry(_objectspace, _RegistryHeader)
                    If _RegistryHeader Is Nothing Then
                    Else
                        _GLAccount.RegistryNumber = _RegistryHeader.RegistryNumber
                        _GLAccount.ImportedRegistryHeader = _RegistryHeader
                        _RegistryHeader.F_GLAccounts = _GLAccount
                    End If
                Else
                    Throw New Exception("*0 összeggel nem lehet iktatni !")
                End If
                _objectspace.CommitChanges()
            End If
        End If

    End Sub


    Private Sub aOpenAccountsPdf_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOpenAccountsPdf.Execute

        If Me.View.SelectedObjects.Count > 0 Then
            Try

                Dim _objectspace As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
                Dim _GLAccount As GLAccounts = TryCast(Me.View.SelectedObjects(0), GLAccounts)

                ' Without an attached file, attachments of the imported invoice are shown, or else
                ' those of the imported registry header.
                If _GLAccount.DocumentFile Is Nothing Then
                    If Not _GLAccount.ImportedInvoice Is Nothing Then
                        ViewAttachments.ViewAttachments(_objectspace, Me.Frame, _GLAccount.ImportedInvoice.CustomersFrom, _GLAccount.ImportedInvoice.Customers, _GLAccount.ImportedInvoice.DocumentNumber, "", Nothing)
                    ElseIf Not _GLAccount.ImportedRegistryHeader Is Nothing Then
                        ViewAttachments.ViewAttachments(_objectspace, Me.Frame, _GLAccount.ImportedRegistryHeader.CustomersFrom, _GLAccount.ImportedRegistryHeader.Customers, _GLAccount.ImportedRegistryHeader.DocumentNumber, "", Nothing)
                    Else
                        Throw New Exception("*Nincs dokumentum !")
                    End If
                    Exit Sub

                End If

                Dim _FileData As DevExpress.Persistent.BaseImpl.FileData = Nothing
                _FileData = _GLAccount.DocumentFile

                Dim _p = System.IO.Path.Combine(Path.GetTempPath, Path.GetTempPath, _FileData.FileName)
                ' The file is written to the temp folder under its own name, replacing any earlier
                ' file with that name, then opened with the shell's default program.
                Using _stream As System.IO.Stream = New FileStream(_p, FileMode.Create)
                    _FileData.SaveToStream(_stream)
                End Using
                Process.Start(_p)

            Catch ex As Exception
                ' Errors, including the "no document" exception above, are shown in a message box
                ' instead of propagating.
                MsgBox(ex.Message)

            End Try
        Else
            Throw New Exception("*Nincs egy kijelölt sor sem!")
        End If

    End Sub

    Private Sub aPCICheckGLAccounts_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPCICheckGLAccounts.Execute

        Dim _objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' One unit of work serves the whole selection; balances are recomputed per document's
        ' partner, connection and partner type.
        Dim _UOW As New DevExpress.Xpo.UnitOfWork(_objectspace.Session.DataLayer)

        RaiseEvent InitWork(1, 1, Me.View.SelectedObjects.Count)

        For Each _GLAccounts As GLAccounts In Me.View.SelectedObjects
            RaiseEvent DoWork()
            If Not _GLAccounts Is Nothing Then
                GLFunctions.ReconfigurePCI(_UOW, _GLAccounts.CustomersFrom, _GLAccounts.Customers, _GLAccounts.PartnerType, _GLAccounts.ConnectInfo)
            End If
        Next

        RaiseEvent FinalWork()
        ' The list is refreshed so the recomputed balances are visible.
        Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()

    End Sub

    Private Sub aCloneGLAccounts_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCloneGLAccounts.Execute
        Dim _objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _objectspace_demo As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _oldGLAccounts As GLAccounts = _objectspace_demo.GetObject(TryCast(Me.View.SelectedObjects(0), GLAccounts))
        Dim _oldGUID As Guid
        Dim _newGUID As Guid = Guid.NewGuid
        Dim _newGLAccounts As GLAccounts
        Dim _oldGLRows As GLRows
        Dim _newGLRows As GLRows

        If _oldGLAccounts Is Nothing Then
            Throw New Exception("*Nincs kiválasztott elem!")
        End If

        _newGLAccounts = _objectspace_demo.CreateObject(Of GLAccounts)()
        _newGLAccounts.GLDocumentType = eGLDocumentType.eGLAccount
        _newGLAccounts.CustomersFrom = _oldGLAccounts.CustomersFrom
        _newGLAccounts.CurrencyName = _oldGLAccounts.CurrencyName
        _newGLAccounts.CurrencyRate = _oldGLAccounts.CurrencyRate
        _newGLAccounts.DateCreated = _oldGLAccounts.DateCreated
        _newGLAccounts.DateExecution = _oldGLAccounts.DateExecution
        _newGLAccounts.DatePayment = _oldGLAccounts.DatePayment
        _newGLAccounts.NoteHeader = _oldGLAccounts.NoteHeader

        ' The copy starts editable and not reversed; registry number and import links are not
        ' copied.
        _newGLAccounts.IsEditable = True
        _newGLAccounts.IsStorno = False
        _newGLAccounts.PartnerType = _oldGLAccounts.PartnerType
        _newGLAccounts.PaymentOption = _oldGLAccounts.PaymentOption
        _newGLAccounts.CurrencyRateVAT = _oldGLAccounts.CurrencyRateVAT
        _newGLAccounts.Customers = _oldGLAccounts.Customers
        _newGLAccounts.CustomerBankAccounts = _oldGLAccounts.CustomerBankAccounts
        _newGLAccounts.HeaderInfo = _oldGLAccounts.HeaderInfo
        _newGLAccounts.ConnectInfo = _oldGLAccounts.ConnectInfo

        If _oldGLAccounts.GLRows.Count > 0 Then
            ' Rows are sorted by GLRowsGUID so that rows of one entry come in a run.
            _oldGLAccounts.GLRows.Sorting.Add(New DevExpress.Xpo.SortProperty("GLRowsGUID", DevExpress.Xpo.DB.SortingDirection.Ascending))

            For Each _oldGLRows In _oldGLAccounts.GLRows
                _newGLRows = _objectspace_demo.CreateObject(Of GLRows)()
                _newGLRows.GLHeader = _newGLAccounts
                _newGLRows.DebitChartOfAccounts = _oldGLRows.DebitChartOfAccounts
                _newGLRows.CreditChartOfAccounts = _oldGLRows.CreditChartOfAccounts
                _newGLRows.AmountHUF = _oldGLRows.AmountHUF
                _newGLRows.AmountDEV = _oldGLRows.AmountDEV
                _newGLRows.Customer = _oldGLRows.Customer
                _newGLRows.DateVAT = _oldGLRows.DateVAT
                _newGLRows.VAT = _oldGLRows.VAT
                _newGLRows.NoteRows = _oldGLRows.NoteRows
                _newGLRows.UniqueObjects = _oldGLRows.UniqueObjects
                _newGLRows.Controlling = _oldGLRows.Controlling
                _newGLRows.JobNumberObjects = _oldGLRows.JobNumberObjects
                _newGLRows.CostPlace = _oldGLRows.CostPlace
                _newGLRows.CostHolder = _oldGLRows.CostHolder

                _newGLRows.ConnectInfo = _oldGLRows.ConnectInfo
                _newGLRows.PartnerType = _oldGLRows.PartnerType

                _newGLRows.GLRowsTypeVAT = _oldGLRows.GLRowsTypeVAT

                ' A new GUID starts whenever the source GUID changes, so rows sharing one source
                ' GUID share one new GUID and stay grouped as an entry.
                If _oldGUID <> _oldGLRows.GLRowsGUID Then
                    _newGUID = Guid.NewGuid()
                End If

                _newGLRows.GLRowsGUID = _newGUID

                _oldGUID = _oldGLRows.GLRowsGUID
            Next

        End If
        ' The copy lives in a fresh object space and is stored only when the user saves the opened
        ' view.
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(_objectspace_demo, _
        "GLAccounts_DetailView", True, _newGLAccounts)


    End Sub

    Private Sub aCreateMixedPCI_GLAccount_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCreateMixedPCI_GLAccount.CustomizePopupWindowParams
        Dim _objectspace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _GLAccountMixedPCI As GLAccountMixedPCI = _objectspace.CreateObject(Of GLAccountMixedPCI)()
        e.View = Application.CreateDetailView(_objectspace, "GLAccountMixedPCI_DetailView", True, _GLAccountMixedPCI)
    End Sub

    Private Sub aCreateMixedPCI_GLAccount_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aCreateMixedPCI_GLAccount.Execute
        Dim _objectspace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _UOW As New DevExpress.Xpo.UnitOfWork(_objectspace.Session.DataLayer)
        Dim _Selected As GLAccountMixedPCI = CType(e.PopupWindow.View.SelectedObjects(0), GLAccountMixedPCI)

        Dim _GLAccounts As GLAccounts = Nothing
        Dim _PCIChartOfAccounts As ChartOfAccounts = Nothing
        Dim _ChartOfAccount As ChartOfAccounts = Nothing
        Dim _GLRows As GLRows = Nothing
        Dim _PCIGROUP As PCIGroup = Nothing
        Dim _GLMixed As GLMixed = Nothing
        Dim _NewGLRows As GLRows = Nothing
        Dim _Header As GLHeader
        Dim _Uniq As Guid = New Guid
        RaiseEvent InitWork(1, 1, Me.View.SelectedObjects.Count)


        For Each _GLAccounts In Me.View.SelectedObjects

            RaiseEvent DoWork()
            _GLAccounts = _objectspace.GetObjectByKey(Of GLAccounts)(_GLAccounts.Oid)
            ' Only receivables paid in cash are handled, and only when the chosen account has no
            ' child accounts.
            If _GLAccounts.PartnerType = ePartnerType.eReceivables AndAlso _GLAccounts.PaymentOption IsNot Nothing AndAlso _GLAccounts.PaymentOption.PayMode = ePayMode.InCash AndAlso _Selected.ChartOfAccounts.Children.Count = 0 Then
                _PCIGROUP = _objectspace.FindObject(Of PCIGroup)(CriteriaOperator.Parse("PartnerType=? and CustomersFrom=? and Customers=? and ConnectInfo=?", _GLAccounts.PartnerType, _GLAccounts.CustomersFrom, _GLAccounts.Customers, _GLAccounts.ConnectInfo))
                ' Nothing is posted when the partner group is missing or its forint balance is
                ' already zero.
                If Not _PCIGROUP Is Nothing AndAlso _PCIGROUP.BallanceHUF <> 0 Then
                    For Each _GLRows In _GLAccounts.GLRows
                        _GLMixed = _objectspace.CreateObject(Of GLMixed)()
                        _GLMixed.DateCreated = _GLAccounts.DateExecution
                        _GLMixed.DateExecution = _GLAccounts.DateExecution
                        _GLMixed.CustomersFrom = _GLAccounts.CustomersFrom
                        _GLMixed.DatePayment = _GLAccounts.DateExecution
                        _GLMixed.CurrencyName = _GLAccounts.CurrencyName
                        _GLMixed.CurrencyRate = _GLAccounts.CurrencyRate
                        _GLMixed.IsEditable = False
                        _GLMixed.DocumentNumber = _GLAccounts.ConnectInfo & " -> technikai pontozása"
                        _GLMixed.IsStorno = False
                        _GLMixed.NoteHeader = "Technikai pontozás "
                        _Header = _GLMixed 'esetleges prop.kiegészítése
                        _NewGLRows = _objectspace.CreateObject(Of GLRows)()
                        _NewGLRows.InAmountHUF = _GLAccounts.AmountHUFBrutto
                        _NewGLRows.InAmountDEV = _GLAccounts.AmountDEVBrutto
                        _Uniq = Guid.NewGuid
                        ' The offsetting entry moves the document's whole gross amount from the
                        ' first row's debit account to the chosen account; Exit For below keeps it
                        ' to one entry per document.
                        _NewGLRows.AddGLRows(_Header, _objectspace.GetObject(Of ChartOfAccounts)(_Selected.ChartOfAccounts), _GLRows.DebitChartOfAccounts, _GLAccounts.AmountDEVBrutto, _
                         _GLAccounts.AmountHUFBrutto, Nothing, _GLAccounts.Customers, _GLAccounts.DateExecution, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, _GLAccounts.ConnectInfo, eGLRowsTypeVAT.eNettoRow, _Uniq, eTransactionType.ePartnerCredit, eCashType.eNormal, ePartnerType.eReceivables)
                        ' Committed before ReconfigurePCI because that call reads through its own
                        ' unit of work.
                        _objectspace.CommitChanges()
                        GLFunctions.ReconfigurePCI(_UOW, _GLAccounts.CustomersFrom, _GLAccounts.Customers, ePartnerType.eReceivables, _GLAccounts.ConnectInfo)
                        Exit For
                    Next
                End If
            End If

        Next

        _objectspace.CommitChanges()
        RaiseEvent FinalWork()

    End Sub

    Private Sub aToTable_GLAccounts_Telephone_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aToTable_GLAccounts_Telephone.CustomizePopupWindowParams

        Dim _objectspace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _GLAccounts As GLAccounts = _objectspace.GetObject(TryCast(Me.View.SelectedObjects(0), GLAccounts))
        If _GLAccounts Is Nothing Then Exit Sub

        Dim _CollectionSource As New CollectionSource(_objectspace, GetType(RegistryTelephone))
        Dim _RegistryTelephone As RegistryTelephone
        Dim _PhonesCollection As New XPCollection(Of Phones)(_objectspace.Session, CriteriaOperator.Parse(""))
        Dim _Phones As Phones
        Dim _RegistryTelephoneParameters As RegistryTelephoneParameters = _objectspace.FindObject(Of RegistryTelephoneParameters)(CriteriaOperator.Parse("CustomersFrom.Oid=?", _GLAccounts.CustomersFrom.Oid))

        ' One registry line per phone is created or reused, keyed by document and UniqueObjects,
        ' so reopening the popup does not duplicate lines.
        For Each _Phones In _PhonesCollection
            _RegistryTelephone = _objectspace.FindObject(Of RegistryTelephone)(CriteriaOperator.Parse("GLAccounts=? and UniqueObjects=?", _GLAccounts, _Phones.UniqueObjects))
            If _RegistryTelephone Is Nothing Then _RegistryTelephone = _objectspace.CreateObject(Of RegistryTelephone)()
            _RegistryTelephone.UniqueObjects = _Phones.UniqueObjects
            _RegistryTelephone.RegistryTelephoneParameters = _RegistryTelephoneParameters
            _RegistryTelephone.GLAccounts = _GLAccounts
            _CollectionSource.Add(_RegistryTelephone)
        Next
        ' The lines are committed before the list is built so the criteria below can load them
        ' from the database.
        _objectspace.CommitChanges()
        _CollectionSource.BeginUpdateCriteria()
        _CollectionSource.Criteria("ByTelephone") = CriteriaOperator.Parse("GLAccounts.Oid=?", _GLAccounts.Oid)
        _CollectionSource.EndUpdateCriteria()
        e.View = Application.CreateListView("RegistryTelephone_ListView", _CollectionSource, False)

    End Sub

    Private Sub aToTable_GLAccounts_Telephone_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aToTable_GLAccounts_Telephone.Execute

        Dim _objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _GLAccounts As GLAccounts = TryCast(Me.View.SelectedObjects(0), GLAccounts)
        Dim _RegistryTelephone As RegistryTelephone
        Dim _listview As ListView = TryCast(e.PopupWindow.View, ListView)
        If _GLAccounts Is Nothing Then Exit Sub
        ' Telephone costs are only posted on payables documents.
        If _GLAccounts.PartnerType = ePartnerType.eReceivables Then Exit Sub

        Dim _GLHeader As GLHeader = _GLAccounts
        Dim _GLRows As GLRows
        Dim _CreditChartOfAccounts As ChartOfAccounts = _GLAccounts.Customers.CustomersGLParameters.GetChartOfAccounts(_GLAccounts.DateExecution.Year, eVATMode.eIn)
        Dim _DebitChartOfAccounts As ChartOfAccounts = Nothing

        Dim _AmountNettoHUF As Double = 0
        Dim _AmountBruttoDEV As Double = 0
        Dim _AmountVatHUF As Double = 0
        Dim _VAT As VAT
        Dim _TransactionGUID As Guid
        Dim _UniqueObjects As UniqueObjects
        Dim _Controlling As Controlling
        Try
        If Not _listview Is Nothing Then
            ' Persistence validation is switched off while the rows are posted and switched back
            ' on after the commit.
            Me.Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
            For Each _RegistryTelephone In _listview.CollectionSource.List
                ' Each cost category with a positive gross amount produces a net row on the
                ' category's own account and a VAT row, all in forint with a currency amount of 0.
                If _RegistryTelephone.Amount_Brutto_INTERNET > 0 Then
                    ' Nothing on a Guid gives Guid.Empty, so every row posted here carries the
                    ' empty transaction GUID.
                    _TransactionGUID = Nothing
                    _GLRows = _objectspace.CreateObject(Of GLRows)()
                    _VAT = _objectspace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_DEFAULTVAT)
                    _AmountBruttoDEV = _RegistryTelephone.Amount_Brutto_INTERNET
                    _AmountVatHUF = Math.Round(_AmountBruttoDEV / (1 + _VAT.KeyValue) * _VAT.KeyValue, 0, MidpointRounding.AwayFromZero)
                    _AmountNettoHUF = _AmountBruttoDEV - _AmountVatHUF
                    _UniqueObjects = _objectspace.GetObject(Of UniqueObjects)(_RegistryTelephone.UniqueObjects)
                    _Controlling = _objectspace.GetObject(Of Controlling)(_RegistryTelephone.RegistryTelephoneParameters.Controlling_INTERNET)
                    _DebitChartOfAccounts = _Controlling.GetChartOfAccounts(_GLAccounts.DateExecution.Year, False)
                    _GLRows.AddGLRows(_GLHeader, _DebitChartOfAccounts, _CreditChartOfAccounts, 0, _
                          _AmountNettoHUF, Nothing, _GLAccounts.Customers, _GLHeader.row_DateVAT, _VAT, _GLHeader.row_NoteRows, _UniqueObjects, _Controlling, _GLHeader.row_JobNumberObjects, _GLHeader.row_CostPlace, _GLHeader.row_CostHolder, _GLHeader.row_ConnectInfo, eGLRowsTypeVAT.eNettoRow, _TransactionGUID, eTransactionType.eNotSet, eCashType.ePartner, _GLAccounts.PartnerType)
                    ' The VAT account is picked by the year of row_DateVAT, while expense accounts
                    ' use the year of DateExecution.
                    _DebitChartOfAccounts = _VAT.GetChartOfAccounts(_GLAccounts.row_DateVAT.Year, eVATMode.eIn)
                    _GLRows.AddGLRows(_GLHeader, _DebitChartOfAccounts, _CreditChartOfAccounts, 0, _
                         _AmountVatHUF, Nothing, _GLAccounts.Customers, _GLHeader.row_DateVAT, _VAT, _GLHeader.row_NoteRows, Nothing, Nothing, Nothing, Nothing, Nothing, _GLHeader.row_ConnectInfo, eGLRowsTypeVAT.eVATRow, _TransactionGUID, eTransactionType.eNotSet, eCashType.ePartner, _GLAccounts.PartnerType)

                End If
                If _RegistryTelephone.Amount_Brutto_OTHER_DEFAULTVAT > 0 Then
                    _TransactionGUID = Nothing
                    _GLRows = _objectspace.CreateObject(Of GLRows)()
                    _VAT = _objectspace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_DEFAULTVAT)
                    _AmountBruttoDEV = _RegistryTelephone.Amount_Brutto_OTHER_DEFAULTVAT
                    _AmountVatHUF = Math.Round(_AmountBruttoDEV / (1 + _VAT.KeyValue) * _VAT.KeyValue, 0, MidpointRounding.AwayFromZero)
                    _AmountNettoHUF = _AmountBruttoDEV - _AmountVatHUF
                    _UniqueObjects = _objectspace.GetObject(Of UniqueObjects)(_RegistryTelephone.UniqueObjects)
                    _Controlling = _objectspace.GetObject(Of Controlling)(_RegistryTelephone.RegistryTelephoneParameters.Controlling_OTHER_DEFAULTVAT)
                    _DebitChartOfAccounts = _Controlling.GetChartOfAccounts(_GLAccounts.DateExecution.Year, False)
                    _GLRows.AddGLRows(_GLHeader, _DebitChartOfAccounts, _CreditChartOfAccounts, 0, _
                          _AmountNettoHUF, Nothing, _GLAccounts.Customers, _GLHeader.row_DateVAT, _VAT, _GLHeader.row_NoteRows, _UniqueObjects, _Controlling, _GLHeader.row_JobNumberObjects, _GLHeader.row_CostPlace, _GLHeader.row_CostHolder, _GLHeader.row_ConnectInfo, eGLRowsTypeVAT.eNettoRow, _TransactionGUID, eTransactionType.eNotSet, eCashType.ePartner, _GLAccounts.PartnerType)
                    _DebitChartOfAccounts = _VAT.GetChartOfAccounts(_GLAccounts.row_DateVAT.Year, eVATMode.eIn)
                    _GLRows.AddGLRows(_GLHeader, _DebitChartOfAccounts, _CreditChartOfAccounts, 0, _
                         _AmountVatHUF, Nothing, _GLAccounts.Customers, _GLHeader.row_DateVAT, _VAT, _GLHeader.row_NoteRows, Nothing, Nothing, Nothing, Nothing, Nothing, _GLHeader.row_ConnectInfo, eGLRowsTypeVAT.eVATRow, _TransactionGUID, eTransactionType.eNotSet, eCashType.ePartner, _GLAccounts.PartnerType)

                End If
                If _RegistryTelephone.Amount_Brutto_OTHER_NOVAT > 0 Then
                    _TransactionGUID = Nothing
                    _GLRows = _objectspace.CreateObject(Of GLRows)()
                    _VAT = _objectspace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_NOVAT)
                    _AmountBruttoDEV = _RegistryTelephone.Amount_Brutto_OTHER_NOVAT
                    ' With a VAT key of 0 the formula gives 0 VAT and the whole gross amount
                    ' becomes net.
                    _AmountVatHUF = Math.Round(_AmountBruttoDEV / (1 + _VAT.KeyValue) * _VAT.KeyValue, 0, MidpointRounding.AwayFromZero)
                    _AmountNettoHUF = _AmountBruttoDEV - _AmountVatHUF
                    _UniqueObjects = _objectspace.GetObject(Of UniqueObjects)(_RegistryTelephone.UniqueObjects)
                    _Controlling = _objectspace.GetObject(Of Controlling)(_RegistryTelephone.RegistryTelephoneParameters.Controlling_OTHER_NOVAT)
                    _DebitChartOfAccounts = _Controlling.GetChartOfAccounts(_GLAccounts.DateExecution.Year, False)
                    _GLRows.AddGLRows(_GLHeader, _DebitChartOfAccounts, _CreditChartOfAccounts, 0, _
                          _AmountNettoHUF, Nothing, _GLAccounts.Customers, _GLHeader.row_DateVAT, _VAT, _GLHeader.row_NoteRows, _UniqueObjects, _Controlling, _GLHeader.row_JobNumberObjects, _GLHeader.row_CostPlace, _GLHeader.row_CostHolder, _GLHeader.row_ConnectInfo, eGLRowsTypeVAT.eNettoRow, _TransactionGUID, eTransactionType.eNotSet, eCashType.ePartner, _GLAccounts.PartnerType)
                    _DebitChartOfAccounts = _VAT.GetChartOfAccounts(_GLAccounts.row_DateVAT.Year, eVATMode.eIn)
                    _GLRows.AddGLRows(_GLHeader, _DebitChartOfAccounts, _CreditChartOfAccounts, 0, _
                         _AmountVatHUF, Nothing, _GLAccounts.Customers, _GLHeader.row_DateVAT, _VAT, _GLHeader.row_NoteRows, Nothing, Nothing, Nothing, Nothing, Nothing, _GLHeader.row_ConnectInfo, eGLRowsTypeVAT.eVATRow, _TransactionGUID, eTransactionType.eNotSet, eCashType.ePartner, _GLAccounts.PartnerType)

                End If
                If _RegistryTelephone.Amount_Brutto_PARKING > 0 Then
                    _TransactionGUID = Nothing
                    _GLRows = _objectspace.CreateObject(Of GLRows)()
                    _VAT = _objectspace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_NOVAT)
                    _AmountBruttoDEV = _RegistryTelephone.Amount_Brutto_PARKING
                    _AmountVatHUF = Math.Round(_AmountBruttoDEV / (1 + _VAT.KeyValue) * _VAT.KeyValue, 0, MidpointRounding.AwayFromZero)
                    _AmountNettoHUF = _AmountBruttoDEV - _AmountVatHUF
                    _UniqueObjects = _objectspace.GetObject(Of UniqueObjects)(_RegistryTelephone.UniqueObjects)
                    _Controlling = _objectspace.GetObject(Of Controlling)(_RegistryTelephone.RegistryTelephoneParameters.Controlling_PARKING)
                    _DebitChartOfAccounts = _Controlling.GetChartOfAccounts(_GLAccounts.DateExecution.Year, False)
                    _GLRows.AddGLRows(_GLHeader, _DebitChartOfAccounts, _CreditChartOfAccounts, 0, _
                          _AmountNettoHUF, Nothing, _GLAccounts.Customers, _GLHeader.row_DateVAT, _VAT, _GLHeader.row_NoteRows, _UniqueObjects, _Controlling, _GLHeader.row_JobNumberObjects, _GLHeader.row_CostPlace, _GLHeader.row_CostHolder, _GLHeader.row_ConnectInfo, eGLRowsTypeVAT.eNettoRow, _TransactionGUID, eTransactionType.eNotSet, eCashType.ePartner, _GLAccounts.PartnerType)
                    _DebitChartOfAccounts = _VAT.GetChartOfAccounts(_GLAccounts.row_DateVAT.Year, eVATMode.eIn)
                    _GLRows.AddGLRows(_GLHeader, _DebitChartOfAccounts, _CreditChartOfAccounts, 0, _
                         _AmountVatHUF, Nothing, _GLAccounts.Customers, _GLHeader.row_DateVAT, _VAT, _GLHeader.row_NoteRows, Nothing, Nothing, Nothing, Nothing, Nothing, _GLHeader.row_ConnectInfo, eGLRowsTypeVAT.eVATRow, _TransactionGUID, eTransactionType.eNotSet, eCashType.ePartner, _GLAccounts.PartnerType)

                End If
                If _RegistryTelephone.Amount_Brutto_TELEPHON > 0 Then
                    _TransactionGUID = Nothing
                    _GLRows = _objectspace.CreateObject(Of GLRows)()
                    _VAT = _objectspace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_DEFAULTVAT)
                    ' Only 0.7 of the telephone gross is split for VAT. Example: 10000 becomes
                    ' 7000, and at 0.27 the VAT is 7000 / 1.27 * 0.27 = 1488 after rounding.
                    _AmountBruttoDEV = Math.Round(_RegistryTelephone.Amount_Brutto_TELEPHON * 0.7, 0, MidpointRounding.AwayFromZero)
                    _AmountVatHUF = Math.Round(_AmountBruttoDEV / (1 + _VAT.KeyValue) * _VAT.KeyValue, 0, MidpointRounding.AwayFromZero)
                    _AmountNettoHUF = _AmountBruttoDEV - _AmountVatHUF
                    _UniqueObjects = _objectspace.GetObject(Of UniqueObjects)(_RegistryTelephone.UniqueObjects)
                    _DebitChartOfAccounts = _VAT.GetChartOfAccounts(_GLAccounts.row_DateVAT.Year, eVATMode.eIn)
                    _GLRows.AddGLRows(_GLHeader, _DebitChartOfAccounts, _CreditChartOfAccounts, 0, _
                         _AmountVatHUF, Nothing, _GLAccounts.Customers, _GLHeader.row_DateVAT, _VAT, _GLHeader.row_NoteRows, Nothing, Nothing, Nothing, Nothing, Nothing, _GLHeader.row_ConnectInfo, eGLRowsTypeVAT.eVATRow, _TransactionGUID, eTransactionType.eNotSet, eCashType.ePartner, _GLAccounts.PartnerType)
                    _GLRows = _objectspace.CreateObject(Of GLRows)()
                    _VAT = _objectspace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_DEFAULTVAT)
                    ' The two telephone net rows take precomputed net amounts from the registry
                    ' record, not values derived from the split above.
                    _AmountNettoHUF = _RegistryTelephone.AmountNetto_TELEPHON_80
                    _UniqueObjects = _objectspace.GetObject(Of UniqueObjects)(_RegistryTelephone.UniqueObjects)
                    _Controlling = _objectspace.GetObject(Of Controlling)(_RegistryTelephone.RegistryTelephoneParameters.Controlling_TELEPHON_80)
                    _DebitChartOfAccounts = _Controlling.GetChartOfAccounts(_GLAccounts.DateExecution.Year, False)
                    _GLRows.AddGLRows(_GLHeader, _DebitChartOfAccounts, _CreditChartOfAccounts, 0, _
                          _AmountNettoHUF, Nothing, _GLAccounts.Customers, _GLHeader.row_DateVAT, _VAT, _GLHeader.row_NoteRows, _UniqueObjects, _Controlling, _GLHeader.row_JobNumberObjects, _GLHeader.row_CostPlace, _GLHeader.row_CostHolder, _GLHeader.row_ConnectInfo, eGLRowsTypeVAT.eNettoRow, _TransactionGUID, eTransactionType.eNotSet, eCashType.ePartner, _GLAccounts.PartnerType)
                    _GLRows = _objectspace.CreateObject(Of GLRows)()
                    _VAT = _objectspace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_DEFAULTVAT)
                    _AmountNettoHUF = _RegistryTelephone.AmountNetto_TELEPHON_20
                    _UniqueObjects = _objectspace.GetObject(Of UniqueObjects)(_RegistryTelephone.UniqueObjects)
                    _Controlling = _objectspace.GetObject(Of Controlling)(_RegistryTelephone.RegistryTelephoneParameters.Controlling_TELEPHON_20)
                    _DebitChartOfAccounts = _Controlling.GetChartOfAccounts(_GLAccounts.DateExecution.Year, False)
                    _GLRows.AddGLRows(_GLHeader, _DebitChartOfAccounts, _CreditChartOfAccounts, 0, _
                          _AmountNettoHUF, Nothing, _GLAccounts.Customers, _GLHeader.row_DateVAT, _VAT, _GLHeader.row_NoteRows, _UniqueObjects, _Controlling, _GLHeader.row_JobNumberObjects, _GLHeader.row_CostPlace, _GLHeader.row_CostHolder, _GLHeader.row_ConnectInfo, eGLRowsTypeVAT.eNettoRow, _TransactionGUID, eTransactionType.eNotSet, eCashType.ePartner, _GLAccounts.PartnerType)

                End If
            Next
        End If
        _objectspace.CommitChanges()
        Finally
        Me.Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
        End Try
        Me.View.Refresh()
    End Sub

    Private Sub aGenerateOpenClosePCIRecord_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aGenerateOpenClosePCIRecord.CustomizePopupWindowParams

        Dim _objectspace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _GLAccountsOpenClosePCIPopup As GLAccountsOpenClosePCIPopup = _objectspace.CreateObject(Of GLAccountsOpenClosePCIPopup)()
        e.View = Application.CreateDetailView(_objectspace, "GLAccountsOpenClosePCIPopup_DetailView", True, _GLAccountsOpenClosePCIPopup)

    End Sub

    Private Sub aGenerateOpenClosePCIRecord_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aGenerateOpenClosePCIRecord.Execute

        Dim _GLAccountsOpenClosePCIPopup As GLAccountsOpenClosePCIPopup = TryCast(e.PopupWindow.View.SelectedObjects(0), GLAccountsOpenClosePCIPopup)
        Dim _objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UOW As New DevExpress.Xpo.UnitOfWork(_objectspace.Session.DataLayer)

        RaiseEvent InitWork(1, 1, Me.View.SelectedObjects.Count)
        Dim _GLAccounts As GLAccounts
        For Each _GLAccounts In Me.View.SelectedObjects
            RaiseEvent DoWork()
            MakeOpenClosePCI(_UOW, _GLAccounts.CustomersFrom, _GLAccounts.Customers, _GLAccounts.PartnerType, _GLAccounts.ConnectInfo, _GLAccountsOpenClosePCIPopup.YearClose, _GLAccountsOpenClosePCIPopup.GLRowsTypeSelect)
        Next

        RaiseEvent FinalWork()

    End Sub


    Public Sub MakeOpenClosePCI(ByVal _uow As DevExpress.Xpo.UnitOfWork, ByVal _CustomersFrom As CustomersFrom, ByVal _Customers As Customers, ByVal _PartnerType As ePartnerType, ByVal _ConnectInfo As String, ByVal _YearClose As Long, ByVal _GLRowsTypeSelect As eGLRowsTypeSelect)

        Dim _GLMixedClose As GLMixed = Nothing
        Dim _GLMixedOpen As GLMixed = Nothing
        Dim _CloseDebitChartOfAccounts As ChartOfAccounts = Nothing
        Dim _OpenDebitChartOfAccounts As ChartOfAccounts = Nothing
        Dim _CloseCreditChartOfAccounts As ChartOfAccounts = Nothing
        Dim _OpenCreditChartOfAccounts As ChartOfAccounts = Nothing
        Dim _ChartOfAccountsName As String
        Dim _AmountNettoHUFDEBIT As Double = 0
        Dim _AmountNettoHUFCREDIT As Double = 0
        Dim _AmountNettoHUFBALLANCE As Double = 0
        Dim _GLRowsClose As GLRows = Nothing
        Dim _GLRowsOpen As GLRows = Nothing

        _CustomersFrom = _uow.GetObjectByKey(Of CustomersFrom)(_CustomersFrom.Oid)
        _Customers = _uow.GetObjectByKey(Of Customers)(_Customers.Oid)
        ' A closing row already present for this partner, connection and year stops the run, so
        ' closing is never generated twice for the same year.
        _GLRowsClose = _uow.FindObject(Of GLRows)(CriteriaOperator.Parse("GLHeader.CustomersFrom=? and Customer=? and GLRowsType=2 and ConnectInfo=? and PartnerType=? and GLHeader.IsEditable=False and GetYear(GLHeader.DateExecution)=?", _CustomersFrom, _Customers, _ConnectInfo, _PartnerType, _YearClose))
        If Not _GLRowsClose Is Nothing Then Exit Sub
        If _PartnerType = ePartnerType.ePayabels Then
            _ChartOfAccountsName = _Customers.CustomersGLParameters.GetChartOfAccounts(_YearClose, eVATMode.eIn).AccountNumber
            _CloseCreditChartOfAccounts = _uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber='492' and AccountYear=?", _YearClose))
            _CloseDebitChartOfAccounts = _Customers.CustomersGLParameters.GetChartOfAccounts(_YearClose, eVATMode.eIn)
            _OpenDebitChartOfAccounts = _uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber='491' and AccountYear=?", _YearClose + 1))
            _OpenCreditChartOfAccounts = _Customers.CustomersGLParameters.GetChartOfAccounts(_YearClose + 1, eVATMode.eIn)
        Else
            _ChartOfAccountsName = _Customers.CustomersGLParameters.GetChartOfAccounts(_YearClose, eVATMode.eOut).AccountNumber
            _CloseDebitChartOfAccounts = _uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber='492' and AccountYear=?", _YearClose))
            _CloseCreditChartOfAccounts = _Customers.CustomersGLParameters.GetChartOfAccounts(_YearClose, eVATMode.eOut)
            _OpenCreditChartOfAccounts = _uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber='491' and AccountYear=?", _YearClose + 1))
            _OpenDebitChartOfAccounts = _Customers.CustomersGLParameters.GetChartOfAccounts(_YearClose + 1, eVATMode.eOut)
        End If
        ' The balance counts only finalized documents of the closing year on the partner's ledger
        ' account, and leaves out earlier closing rows so they do not cancel the balance they
        ' closed.
        Dim _GLRowsQuery = From _GLRows In New XPQuery(Of GLRows)(_uow) _
                   Where _GLRows.GLHeader.CustomersFrom.Oid = _CustomersFrom.Oid _
                   And _GLRows.Customer.Oid = _Customers.Oid _
                   And _GLRows.ConnectInfo = _ConnectInfo _
                   And _GLRows.PartnerType = _PartnerType _
                   And _GLRows.GLHeader.DateExecution.Year = _YearClose _
                   And _GLRows.GLHeader.IsEditable = False _
                   And _GLRows.GLRowsType <> eGLRowsType.eClose _
                   And _GLRows.GLHeader IsNot Nothing _
                   And (_GLRows.DebitChartOfAccounts.AccountNumber = _ChartOfAccountsName _
                   Or _GLRows.CreditChartOfAccounts.AccountNumber = _ChartOfAccountsName) _
                   Select Customers = _GLRows.Customer, _GLRows.PartnerType, _GLRows.ConnectInfo, DebitChartOfAccount = _GLRows.DebitChartOfAccounts, _
                        CreditChartOfAccount = _GLRows.CreditChartOfAccounts, _GLRows.AmountHUF

        For Each _ROW In _GLRowsQuery
            If _ROW.DebitChartOfAccount.AccountNumber = _ChartOfAccountsName Then _AmountNettoHUFDEBIT += _ROW.AmountHUF
            If _ROW.CreditChartOfAccount.AccountNumber = _ChartOfAccountsName Then _AmountNettoHUFCREDIT += _ROW.AmountHUF
        Next

        ' Balance is debit minus credit on the partner account. Example: receivables with 150000
        ' debit and 120000 credit give 30000; payables with 80000 debit and 100000 credit give
        ' -20000.
        _AmountNettoHUFBALLANCE = _AmountNettoHUFDEBIT - _AmountNettoHUFCREDIT

        ' A balance rounding to zero produces no closing or opening record.
        If Math.Round(_AmountNettoHUFBALLANCE) = 0 Then Exit Sub

        If (_GLRowsTypeSelect = eGLRowsTypeSelect.eBoth) Or _
           (_GLRowsTypeSelect = eGLRowsTypeSelect.eClose) Then
            ' The criteria use the number 2 for closing rows and 1 for opening rows, while rows
            ' are written with eClose and eOpen; these lookups only find the written rows if the
            ' numbers match.
            _GLRowsClose = _uow.FindObject(Of GLRows)(CriteriaOperator.Parse("GLHeader.CustomersFrom=? and Customer=? and GLRowsType=2 and ConnectInfo=? and PartnerType=? and GLHeader.IsEditable=False and GetYear(GLHeader.DateExecution)=?", _CustomersFrom, _Customers, _ConnectInfo, _PartnerType, _YearClose))
            If Not _GLRowsClose Is Nothing Then
                _GLMixedClose = _GLRowsClose.GLHeader
            Else
                _GLMixedClose = New GLMixed(_uow)
                ' The closing document is dated 31 December of the closing year; the opening one 1
                ' January of the next.
                _GLMixedClose.DateExecution = New Date(_YearClose, 12, 31)
                _GLMixedClose.GLDocumentType = eGLDocumentType.eGLMixed
                _GLMixedClose.DateCreated = _GLMixedClose.DateExecution
                _GLMixedClose.CustomersFrom = _CustomersFrom
                _GLMixedClose.IsEditable = False
            End If
            If _GLRowsClose Is Nothing Then _GLRowsClose = New GLRows(_uow)
            _GLMixedClose.DocumentNumber = _ChartOfAccountsName & " karton zárása " & _YearClose.ToString
            _GLMixedClose.NoteHeader = _Customers.FullName & " partner " & _ChartOfAccountsName & " főkönyvi karton zárása a " & _YearClose.ToString & " évre."
            _GLRowsClose.NoteRows = _GLMixedClose.NoteHeader
            _GLRowsClose.GLHeader = _GLMixedClose
            _GLRowsClose.GLRowsType = eGLRowsType.eClose
            _GLRowsClose.GLRowsTypeVAT = eGLRowsTypeVAT.eNettoRow
            Select Case _PartnerType
                Case ePartnerType.ePayabels
                    ' Payables store the negated balance so the amount is positive for a credit
                    ' balance. Example: -20000 becomes 20000.
                    _GLRowsClose.AmountHUF = _AmountNettoHUFBALLANCE * -1
                Case ePartnerType.eReceivables
                    _GLRowsClose.AmountHUF = _AmountNettoHUFBALLANCE
            End Select

            _GLRowsClose.DebitChartOfAccounts = _CloseDebitChartOfAccounts
            _GLRowsClose.CreditChartOfAccounts = _CloseCreditChartOfAccounts
            _GLRowsClose.Customer = _Customers
            _GLRowsClose.PartnerType = _PartnerType
            _GLRowsClose.ConnectInfo = _ConnectInfo

        End If

        If (_GLRowsTypeSelect = eGLRowsTypeSelect.eBoth) Or _
           (_GLRowsTypeSelect = eGLRowsTypeSelect.eOpen) Then
            ' An opening row already present for the next year is reused and overwritten with the
            ' new balance instead of adding another one.
            _GLRowsOpen = _uow.FindObject(Of GLRows)(CriteriaOperator.Parse("GLHeader.CustomersFrom=? and Customer=? and GLRowsType=1 and ConnectInfo=? and PartnerType=? and GLHeader.IsEditable=False and GetYear(GLHeader.DateExecution)=?", _CustomersFrom, _Customers, _ConnectInfo, _PartnerType, _YearClose + 1))
            If Not _GLRowsOpen Is Nothing Then
                _GLMixedOpen = _GLRowsOpen.GLHeader
            Else
                _GLMixedOpen = New GLMixed(_uow)
                _GLMixedOpen.DateExecution = New Date(_YearClose + 1, 1, 1)
                _GLMixedOpen.GLDocumentType = eGLDocumentType.eGLMixed
                _GLMixedOpen.DateCreated = _GLMixedOpen.DateExecution
                _GLMixedOpen.CustomersFrom = _CustomersFrom
                _GLMixedOpen.IsEditable = False
            End If
            If _GLRowsOpen Is Nothing Then _GLRowsOpen = New GLRows(_uow)
            _GLMixedOpen.DocumentNumber = _ChartOfAccountsName & " karton nyitása " & (_YearClose + 1).ToString
            _GLMixedOpen.NoteHeader = _Customers.FullName & " partner " & _ChartOfAccountsName & " főkönyvi karton nyitása a " & (_YearClose + 1).ToString & " évre."
            _GLRowsOpen.NoteRows = _GLMixedOpen.NoteHeader
            _GLRowsOpen.GLHeader = _GLMixedOpen
            _GLRowsOpen.GLRowsType = eGLRowsType.eOpen
            _GLRowsOpen.GLRowsTypeVAT = eGLRowsTypeVAT.eNettoRow
            Select Case _PartnerType
                Case ePartnerType.ePayabels
                    _GLRowsOpen.AmountHUF = _AmountNettoHUFBALLANCE * -1
                Case ePartnerType.eReceivables
                    _GLRowsOpen.AmountHUF = _AmountNettoHUFBALLANCE
            End Select

            _GLRowsOpen.DebitChartOfAccounts = _OpenDebitChartOfAccounts
            _GLRowsOpen.CreditChartOfAccounts = _OpenCreditChartOfAccounts
            _GLRowsOpen.Customer = _Customers
            _GLRowsOpen.PartnerType = _PartnerType
            _GLRowsOpen.ConnectInfo = _ConnectInfo

        End If

        ' Nothing is saved until this single commit; the unit of work is shared by every document
        ' in the calling loop.
        _uow.CommitChanges()

    End Sub

    Public Sub RemoveOpenClosePCI(ByVal _uow As DevExpress.Xpo.UnitOfWork, _
                                  ByVal _CustomersFrom As Customers, _
                                  ByVal _Customers As Customers, _
                                  ByVal _PartnerType As ePartnerType, _
                                  ByVal _ConnectInfo As String, _
                                  ByVal _YearClose As Long)

        Dim _GLMixedClose As GLMixed = Nothing
        Dim _GLMixedOpen As GLMixed = Nothing
        Dim _GLRowsClose As GLRows = Nothing
        Dim _GLRowsOpen As GLRows = Nothing

        _CustomersFrom = _uow.GetObjectByKey(Of CustomersFrom)(_CustomersFrom.Oid)
        _Customers = _uow.GetObjectByKey(Of Customers)(_Customers.Oid)

        _GLRowsClose = _uow.FindObject(Of GLRows)(CriteriaOperator.Parse("GLHeader.CustomersFrom=? and Customer=? and GLRowsType=2 and ConnectInfo=? and PartnerType=? and GLHeader.IsEditable=False and GetYear(GLHeader.DateExecution)=?", _CustomersFrom, _Customers, _ConnectInfo, _PartnerType, _YearClose))
        If Not _GLRowsClose Is Nothing Then
            _GLMixedClose = _GLRowsClose.GLHeader
        End If

        _GLRowsOpen = _uow.FindObject(Of GLRows)(CriteriaOperator.Parse("GLHeader.CustomersFrom=? and Customer=? and GLRowsType=1 and ConnectInfo=? and PartnerType=? and GLHeader.IsEditable=False and GetYear(GLHeader.DateExecution)=?", _CustomersFrom, _Customers, _ConnectInfo, _PartnerType, _YearClose + 1))

        If Not _GLRowsOpen Is Nothing Then
            _GLMixedOpen = _GLRowsOpen.GLHeader
        End If

        ' Whole headers are deleted with all their rows, not just the partner's row; the opening
        ' record goes before the closing one.
        If Not _GLMixedOpen Is Nothing Then
            _uow.Delete(_GLMixedOpen.GLRows)
            _uow.Delete(_GLMixedOpen)
        End If

        If Not _GLMixedClose Is Nothing Then
            _uow.Delete(_GLMixedClose.GLRows)
            _uow.Delete(_GLMixedClose)
        End If

        _uow.CommitChanges()

    End Sub

    Private Sub aGenerateOpenClosePCIRecord_Storno_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aGenerateOpenClosePCIRecord_Storno.CustomizePopupWindowParams
        Dim _objectspace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _GLAccountsOpenClosePCIPopup As GLAccountsOpenClosePCIPopup = _objectspace.CreateObject(Of GLAccountsOpenClosePCIPopup)()
        e.View = Application.CreateDetailView(_objectspace, "GLAccountsOpenClosePCIPopup_DetailView", True, _GLAccountsOpenClosePCIPopup)

    End Sub

    Private Sub aGenerateOpenClosePCIRecord_Storno_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aGenerateOpenClosePCIRecord_Storno.Execute
        Dim _GLAccountsOpenClosePCIPopup As GLAccountsOpenClosePCIPopup = TryCast(e.PopupWindow.View.SelectedObjects(0), GLAccountsOpenClosePCIPopup)
        Dim _objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UOW As New DevExpress.Xpo.UnitOfWork(_objectspace.Session.DataLayer)

        RaiseEvent InitWork(1, 1, Me.View.SelectedObjects.Count)
        Dim _GLAccounts As GLAccounts
        For Each _GLAccounts In Me.View.SelectedObjects
            RaiseEvent DoWork()
            ' Several selected documents of the same partner and connection remove the same
            ' records once; later calls find nothing to delete.
            RemoveOpenClosePCI(_UOW, _GLAccounts.CustomersFrom, _GLAccounts.Customers, _GLAccounts.PartnerType, _GLAccounts.ConnectInfo, _GLAccountsOpenClosePCIPopup.YearClose)
        Next

        RaiseEvent FinalWork()

    End Sub

    Private Sub aRestoreDeletedRecord_GLAccounts_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aRestoreDeletedRecord_GLAccounts.Execute
        Dim _objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _SelectedObject As GLAccounts

        RaiseEvent InitWork(1, 1, Me.View.SelectedObjects.Count)

        For Each _SelectedObject In Me.View.SelectedObjects
            RaiseEvent DoWork()
            ' Clearing GCRecord undoes XPO's deferred deletion and the document counts as live
            ' again after the commit.
            _SelectedObject.SetMemberValue("GCRecord", Nothing)
        Next

        _objectspace.CommitChanges()

        RaiseEvent FinalWork()

    End Sub


    ''' <summary>
    ''' Progress reporting: InitWork before a loop with minimum, step and count, DoWork once per
    ''' item, FinalWork when done.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()

End Class
