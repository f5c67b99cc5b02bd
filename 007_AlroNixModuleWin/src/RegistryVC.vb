' Windows-side view controllers for registry, book-entry, general-ledger account and bank views,
' each extending a same-named controller from the shared module and reacting to the current
' View.Id. On activation they switch framework controllers off or change their modes for specific
' views, and on deactivation some of those changes are switched back. Several controllers attach a
' WaitFormClass instance to the base class's DoWork, InitWork and FinalWork events while active.
' The account and bank controllers follow grid selection to enable or disable deletion per record.
' The account controller also fills note combo boxes from active DocumentNote records and lets F12
' store typed text as a new note.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Win.SystemModule
Imports System.Windows.Forms
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Drawing
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module.Registry

''' <summary>
''' Adjusts navigation and editing controllers per registry view; no grid or wait-form events are
''' hooked here.
''' </summary>
Public Class RegistryVC
    Inherits AlroNix.Module.RegistryVC

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Private _WaitFormClass As New WaitFormClass

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor so InitializeComponent and RegisterActions run
        ' first, then adds itself to the container, which then also disposes it.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Both checks are needed: components is disposed only on an explicit dispose and only if
        ' InitializeComponent created it.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        '
        'RegistryVC
        '
    End Sub

#Region "Constructors"


    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Hands the container created by InitializeComponent to the base class, so it must run
        ' after InitializeComponent.
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub

#End Region


    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' On the task detail view the frame's WinModificationsController gets a different handling
        ' mode; it is not set back on deactivation.
        If View.Id = "RegistryTasks_DetailView" Then
            Frame.GetController(Of WinModificationsController).ModificationsHandlingMode = CType(1, ModificationsHandlingMode)
        End If
        If View.Id = "RegistryHeader_DetailView" Then
            'Controllo sulla bonifica
            Dim _Obj As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
            ' Reads the header shown in the detail view, then changes the modification handling
            ' mode as for task details.
            Frame.GetController(Of WinModificationsController).ModificationsHandlingMode = CType(1, ModificationsHandlingMode)
            'Verifico se siamo in lettura o scrittura
            If _Obj.IsEditable = False Then
                ' A non-editable header hides the open-object action, so its rows cannot be opened
                ' from here.
                Frame.GetController(Of OpenObjectController).Active.SetItemValue("", False)
            End If
        End If
        ' Nested lists under a header have their open-object action hidden so rows are not opened
        ' in a separate view.
        If View.Id = "RegistryHeader_WorkFlowCollection_ListView" Then
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", False)
        End If

        If View.Id = "RegistryHeader_RegistryTasks_ListView" Then
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", False)
        End If

        ' Attachments on this list can neither be added from a file, opened nor saved to disk;
        ' only these three actions are switched off.
        If View.Id = "RegistryHeader_RegistryFileData_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.FileAttachments.Win.FileAttachmentListViewController)().AddFromFileAction.Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.FileAttachments.Win.FileAttachmentController)().OpenAction.Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.FileAttachments.Win.FileAttachmentController)().SaveToAction.Active.SetItemValue("", False)
        End If

        If View.Id = "RegistryHeader_RegistryRowsFinancial_ListView" Then
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", False)
        End If

        If View.Id = "RegistryHeader_RegistryRowsFinancialControlling_ListView" Then
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", False)
        End If

        If View.Id = "RegistryTasks_RegistryRowsFinancialControlling_ListView" Then
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", False)
        End If
    End Sub

''' <summary>
''' Re-enables the open-object action only for the three financial row lists; the other views'
''' settings from OnActivated stay as they are.
''' </summary>
Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "RegistryHeader_RegistryRowsFinancial_ListView" Then
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", True)
        End If
        If View.Id = "RegistryHeader_RegistryRowsFinancialControlling_ListView" Then
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", True)
        End If

        If View.Id = "RegistryTasks_RegistryRowsFinancialControlling_ListView" Then
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", True)
        End If
    End Sub

End Class

''' <summary>
''' Only forwards the base class's work events to its wait-form object while the view is active.
''' </summary>
Public Class BookEntryVC
    Inherits AlroNix.Module.BookEntryVC

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    '    'WaitForm
    Private _WaitFormClass As New WaitFormClass

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
    End Sub

#Region "Constructors"


    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' InitializeComponent is empty in this class, so components is still Nothing when passed
        ' here.
        RegisterActions(components)
    End Sub
#End Region


#Region "Base Class Event Handlers"


    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Handlers are added on every activation and removed in OnDeactivated, so each activation
        ' leaves exactly one subscription per event.
        AddHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Removal must use the same instance's methods as in OnActivated, which holds because
        ' _WaitFormClass is created once per controller.
        RemoveHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub

#End Region

End Class

''' <summary>
''' Handles general-ledger account views: modification mode, toolbar hiding, wait-form events,
''' delete rules driven by grid selection, and note combo boxes backed by DocumentNote.
''' </summary>
Public Class GLAccountsVC
    Inherits AlroNix.Module.GLAccountsVC

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Private _WaitFormClass As New WaitFormClass

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
    End Sub


#Region "Constructors"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
#End Region
    Private _GridListEditor As GridListEditor

#Region "Base Class Event Handlers"

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Uses Or, so both IDs are always compared; either match sets the handling mode for the
        ' frame.
        If View.Id = "GLAccounts_DetailView" Or View.Id = "GLAccounts_GLRows_ListView" Then
            Frame.GetController(Of WinModificationsController).ModificationsHandlingMode = CType(2, ModificationsHandlingMode)
        End If
        If View.Id = "GLHeader_GLRows_ListView_Accounts" Then
            ' The toolbar controller is both deactivated and told to hide the toolbar;
            ' OnDeactivated reverses both steps for this view.
            Frame.GetController(Of ToolbarVisibilityController).Active.SetItemValue("", False)
            Frame.GetController(Of ToolbarVisibilityController)().SetToolbarVisibility(False)
        End If

        ' Wait-form handlers are paired with the RemoveHandler calls in OnDeactivated so they
        ' never pile up across activations.
        AddHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork


        'Gestione implementazione visibilità note
        'Lanciato dopo che generato i controlli ho inserito l'handler nell'activated altrimenti il control non è visibile
        AddHandler View.ControlsCreated, AddressOf View_Controlcreated
        ' Reactivated on a list whose grid exists: OnDeactivated unhooked the selection, hook it again.
        If View.Id = "GLAccounts_ListView" AndAlso View.IsControlCreated Then HookSelection(True)
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "GLHeader_GLRows_ListView_Accounts" Then
            Frame.GetController(Of ToolbarVisibilityController).Active.SetItemValue("", True)
            Frame.GetController(Of ToolbarVisibilityController)().SetToolbarVisibility(True)
        End If
        ' Removed on every deactivation so the next activation's AddHandler does not call
        ' View_Controlcreated twice.
        RemoveHandler View.ControlsCreated, AddressOf View_Controlcreated
        ' Detaches the selection rule before the view is left, keeping the grid free of this
        ' controller's handler.
        If View.Id = "GLAccounts_ListView" Then HookSelection(False)
        RemoveHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork


    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()

        ' On the first activation the grid does not exist yet in OnActivated, so the hook happens
        ' here; later reactivations hook in OnActivated, and HookSelection's remove-first keeps it
        ' single.
        If View.Id = "GLAccounts_ListView" Then HookSelection(True)


    End Sub

    ''' <summary>
    ''' Hooks (or unhooks) the delete rule to the grid's selection, once: a hook already there is
    ''' removed first. The cast throws if the list view uses an editor other than GridListEditor.
    ''' </summary>
    Private Sub HookSelection(ByVal hook As Boolean)
        ' The grid is reached through the list view's editor; an editor without a GridView yet
        ' makes the method return without change.
        Dim grid As GridView = CType(CType(View, DevExpress.ExpressApp.ListView).Editor, GridListEditor).GridView
        If grid Is Nothing Then Return
        RemoveHandler grid.SelectionChanged, AddressOf GridView_SelectionChanged
        If hook Then AddHandler grid.SelectionChanged, AddressOf GridView_SelectionChanged
    End Sub

    ''' <summary>
    ''' Keeps the delete action in step with the selection; e.g. one locked account disables it, one
    ''' editable account enables it, two rows disable it.
    ''' </summary>
    Private Sub GridView_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs)


        Dim GridView As GridView = TryCast(sender, GridView)


        'Verifica se solo una sola riga selezionata
        If View Is Nothing Then
            Return
        End If

        ' Delete is first enabled and then disabled for a locked record, so moving from a locked
        ' row to an editable one turns deletion back on.
        If View.SelectedObjects.Count = 1 Then
            'Recupera il record 
            Dim _Obj As GLAccounts = TryCast(View.SelectedObjects(0), GLAccounts)
            If _Obj Is Nothing Then Return

            'Controllo se bloccato (no cancellazione)

            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
            If _Obj.IsEditable = False Then
                Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)

            End If
        Else
            ' With no row selected neither branch runs, so the delete action keeps whatever state
            ' the previous selection left.
            If View.SelectedObjects.Count > 1 Then
                Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            End If
    End If

End Sub

    ''' <summary>
    ''' Runs after the detail view's controls exist, which is when the combo box controls of the
    ''' note items can be reached.
    ''' </summary>
    Private Sub View_Controlcreated(sender As Object, e As EventArgs)
        ' Five detail view IDs get the note combo boxes; every other view passes through
        ' untouched.
        If View.Id = "GLAccounts_DetailView" Or View.Id = "GLCassa_DetailView" Or View.Id = "GLBank_DetailView" Or View.Id = "GLCompensation_DetailView" Or View.Id = "GLMixed_DetailView" Then
            Dim Ci As ViewItem = TryCast(View, DevExpress.ExpressApp.DetailView).FindItem("row_NoteRows")
            Dim Combo As DevExpress.XtraEditors.ComboBoxEdit
            Dim ObjectspaceNote As XPObjectSpace
            ' A separate object space is used only to read notes and is disposed at the end of
            ' this block.
            ObjectspaceNote = Application.CreateObjectSpace

            'Memorizzazione Note presenti sulla t abella delle note di ogni riga

            If Ci IsNot Nothing Then

                Combo = TryCast(Ci.Control, DevExpress.XtraEditors.ComboBoxEdit)
                If Combo IsNot Nothing Then


                    ' Only active notes are loaded; their ShortName values are appended to the
                    ' combo's item list, which is not cleared first.
                    Dim NoteRows = From _DocumentNote As DocumentNote In New DevExpress.Xpo.XPQuery(Of DocumentNote)(ObjectspaceNote.Session) Where _DocumentNote.IsActive = True Select New With {.NoteRows = _DocumentNote.ShortName}
                    For Each _DocumentNote In NoteRows
                        Combo.Properties.Items.Add(_DocumentNote.NoteRows)
                    Next
                    ' F12 handling is attached per combo, so pressing F12 in either note field can
                    ' save its text as a note.
                    AddHandler Combo.KeyDown, AddressOf StringComboUserControl_KeyDown
                End If
            End If

            'Memorizzazione Note presenti sulla tabella delle note di testata


            Ci = DirectCast(Me.View, DevExpress.ExpressApp.DetailView).FindItem("NoteHeader")
            ' The header note field gets the same active-note list and F12 handling as the row
            ' note field.
            If Ci IsNot Nothing Then
                Combo = TryCast(Ci.Control, DevExpress.XtraEditors.ComboBoxEdit)
                If Combo IsNot Nothing Then
                    Dim NoteRows = From _DocumentNote In New DevExpress.Xpo.XPQuery(Of DocumentNote)(ObjectspaceNote.Session) Where _DocumentNote.IsActive = True Select New With {.NoteHeader = _DocumentNote.ShortName}
                    For Each _DocumentNote In NoteRows
                        Combo.Properties.Items.Add(_DocumentNote.NoteHeader)
                    Next
                    AddHandler Combo.KeyDown, AddressOf StringComboUserControl_KeyDown
                End If
            End If
            ' Disposed after both queries have been enumerated into the combo boxes, since the
            ' queries read through its session.
            ObjectspaceNote.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Saves the combo's text as a note when F12 is pressed, in its own object space, so the view's
    ''' unsaved changes are not committed with it.
    ''' </summary>
    Private Sub StringComboUserControl_KeyDown(sender As Object, e As KeyEventArgs)
        'Gestione F12 
        Dim _fm As XPObjectSpace
        If e.KeyCode = Keys.F12 Then
            If TypeOf sender Is DevExpress.XtraEditors.ComboBoxEdit Then
                _fm = Application.CreateObjectSpace
                Dim _DocumentNote As DocumentNote = Nothing
                Dim _Value As String = CType(sender, DevExpress.XtraEditors.ComboBoxEdit).Text
                ' Looks up an existing note by exact ShortName; a match means nothing is written.
                _DocumentNote = _fm.FindObject(Of DocumentNote)(DevExpress.Data.Filtering.CriteriaOperator.Parse("ShortName=?", _Value))
                ' For example typing a new phrase and pressing F12 creates one active DocumentNote
                ' with that ShortName; pressing F12 again finds it and adds no duplicate.
                If _DocumentNote Is Nothing Then
                    _DocumentNote = _fm.CreateObject(Of DocumentNote)()
                    _DocumentNote.ShortName = _Value
                    _DocumentNote.IsActive = True
                    ' Committed at once, independent of whether the edited record is later saved.
                    _fm.CommitChanges()
                End If
                ' The new note is not added to the open combo's items; they were filled when the
                ' controls were created.
                _fm.Dispose()
            End If
            ' Marked handled for any F12, even when the sender is not a combo box, so the key goes
            ' no further.
            e.Handled = True
        End If
    End Sub

#End Region


End Class

''' <summary>
''' Handles bank views: modification mode, wait-form events and a selection rule that enables
''' deletion only for a single editable bank record.
''' </summary>
Public Class GLBankVC
    Inherits AlroNix.Module.GLBankVC

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
    End Sub

#Region "Constructors"

    Private _GridListEditor As GridListEditor
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Private _WaitFormClass As New WaitFormClass
#End Region

#Region "Base Class Event Handlers"

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Applies the same modification handling mode as the account controller, for the bank
        ' detail view and its rows list.
        If View.Id = "GLBank_DetailView" Or View.Id = "GLBank_GLRows_ListView" Then
            Frame.GetController(Of WinModificationsController).ModificationsHandlingMode = CType(2, ModificationsHandlingMode)
        End If
        ' Subscribed on activation and removed in OnDeactivated, one subscription per activation.
        AddHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        RemoveHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork

        ' Detaches the selection handler attached in OnViewControlsCreated for the bank list.
        If View.Id = "GLBank_ListView" Then
            Dim listEditor As ListEditor
            Dim grid As GridView

            ' Retrieve a reference to a GridControl
            listEditor = (CType(View, DevExpress.ExpressApp.ListView)).Editor
            ' The cast expects the bank list to be shown through a GridListEditor.
            grid = CType(listEditor, GridListEditor).GridView
            RemoveHandler grid.SelectionChanged, AddressOf GridView_SelectionChanged

        End If

    End Sub


    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()

        ' Attaches the selection rule once the list's grid control exists; it is removed again in
        ' OnDeactivated.
        If View.Id = "GLBank_ListView" Then
            Dim listEditor As ListEditor
            Dim grid As GridView
            ' Retrieve a reference to a GridControl
            listEditor = (CType(View, DevExpress.ExpressApp.ListView)).Editor
            grid = CType(listEditor, GridListEditor).GridView
            AddHandler grid.SelectionChanged, AddressOf GridView_SelectionChanged

        End If

        If View.Id = "GLBank_DetailView" Then
            Beep()
        End If
    End Sub


    ''' <summary>
    ''' Same selection rule as the account list: one editable bank enables delete, one locked bank
    ''' or several rows disable it.
    ''' </summary>
    Private Sub GridView_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs)


        Dim GridView As GridView = TryCast(sender, GridView)


        'Verifica se solo una sola riga selezionata

        If View.SelectedObjects.Count = 1 Then
            'Recupera il record 
            Dim _Obj As GLBank = TryCast(View.SelectedObjects(0), GLBank)
            ' A selected object that is not a GLBank leaves the delete action unchanged.
            If _Obj Is Nothing Then
                Return
            End If

            'Controllo se bloccato (no cancellazione)

            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
            If _Obj.IsEditable = False Then
                Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)

            End If
        Else
            ' An empty selection leaves the delete action as the last selection set it.
            If View.SelectedObjects.Count > 1 Then
                Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            End If
        End If

    End Sub

#End Region

End Class
