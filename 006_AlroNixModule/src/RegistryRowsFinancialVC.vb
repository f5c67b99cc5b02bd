' Shows or hides the framework's New and Delete commands for the financial rows of a registry
' header. In the header's nested rows list, activation switches both commands off, attaches
' handlers to the view's object space and runs the decision once for the master header. Each later
' change, reload, save or delete of a header or a row runs the same decision again. Deactivation
' detaches those handlers and switches both commands back on. All toggling writes to the Active
' list of the two framework controllers in the current frame under the empty key, so this
' controller holds one entry per command that each call overwrites.
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Data.Filtering
''' <summary>
''' Controls New and Delete for the financial rows of a registry header, based on workflow step,
''' edit state and remaining gross amount.
''' </summary>
Public Class RegistryRowsFinancialVC
    Inherits ViewController

    ''' <summary>
    ''' Container created in InitializeComponent, passed to RegisterActions and disposed in Dispose
    ''' when disposing is True.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' MyClass.New runs this class's own parameterless constructor, so InitializeComponent and
        ' RegisterActions have run before the instance is added to the supplied container.
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Must follow InitializeComponent, because components is still Nothing before it.
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        ' The base activation runs first, before this controller writes its own Active entries.
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        If View.Id = "RegistryRowsFinancial_DetailView" Then
            ' The detail view never offers New. Delete is left as it is.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
        End If


        ' Both are hidden on activation.
        ' Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancial turns them back on when its
        ' conditions hold.
        If View.Id = "RegistryHeader_RegistryRowsFinancial_ListView" Then

            ' Every SetItemValue in this class uses the same empty key, so a later call replaces
            ' this False instead of adding a second entry.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            ' These four subscriptions are paired with the RemoveHandler calls in OnDeactivated,
            ' which use the same methods of this same instance.
            AddHandler View.ObjectSpace.ObjectChanged, AddressOf _RegistryRowsFinancial_ListView_ObjectChanged
            AddHandler View.ObjectSpace.ObjectReloaded, AddressOf _RegistryRowsFinancial_ListView_ObjectReloaded
            AddHandler View.ObjectSpace.ObjectSaved, AddressOf _RegistryRowsFinancial_ListView_ObjectSaved
            AddHandler View.ObjectSpace.ObjectDeleted, AddressOf _RegistryRowsFinancial_ListView_ObjectDeleted
            ' The initial decision runs only for a ListView whose source is a
            ' PropertyCollectionSource. Otherwise both commands stay hidden until one of the
            ' subscribed events reports a header or a row.
            Dim _listView As ListView = TryCast(View, ListView)
            If _listView IsNot Nothing Then
                Dim _source As PropertyCollectionSource = TryCast(_listView.CollectionSource, PropertyCollectionSource)
                If _source IsNot Nothing Then
                    ' When the master object is not a RegistryHeader, the cast yields Nothing and
                    ' the decision method returns at once, so both commands stay hidden.
                    Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancial(TryCast(_source.MasterObject, RegistryHeader))
                End If
            End If
        End If

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Restores with the same key as OnActivated, so the next view in this frame gets New back.
        If View.Id = "RegistryRowsFinancial_DetailView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
        End If

        If View.Id = "RegistryHeader_RegistryRowsFinancial_ListView" Then

            ' RemoveHandler uses View.ObjectSpace, so it detaches from the same object space the
            ' handlers were added to in OnActivated.
            RemoveHandler View.ObjectSpace.ObjectChanged, AddressOf _RegistryRowsFinancial_ListView_ObjectChanged
            RemoveHandler View.ObjectSpace.ObjectReloaded, AddressOf _RegistryRowsFinancial_ListView_ObjectReloaded
            RemoveHandler View.ObjectSpace.ObjectSaved, AddressOf _RegistryRowsFinancial_ListView_ObjectSaved
            RemoveHandler View.ObjectSpace.ObjectDeleted, AddressOf _RegistryRowsFinancial_ListView_ObjectDeleted
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If

    End Sub

#Region "RegistryHeader_RegistryRowsFinancial_ListView"
    Private Sub RegistryHeader_RegistryRowsFinancial_ListView_MasterObjectChanged(ByVal sender As Object, ByVal e As DevExpress.Xpo.ObjectChangeEventArgs)
        Dim _currObject As RegistryHeader = TryCast(e.Object, RegistryHeader)
        Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancial(_currObject)

    End Sub
    Private Sub _RegistryRowsFinancial_ListView_ObjectChanged(ByVal sender As Object, ByVal e As ObjectChangedEventArgs)
        Dim _currObject As RegistryHeader = TryCast(e.Object, RegistryHeader)
        ' The changed object may be a header or one of its rows. A row is mapped to its parent
        ' header, so both cases reach the same decision.
        Dim _currObjectRegistryRows As RegistryRowsFinancial = TryCast(e.Object, RegistryRowsFinancial)
        If _currObject IsNot Nothing Then
            Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancial(_currObject)
        End If
        If _currObjectRegistryRows IsNot Nothing Then
            ' A row without a RegistryHeader passes Nothing, and the decision returns without
            ' touching either command.
            Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancial(_currObjectRegistryRows.RegistryHeader)
        End If
    End Sub
    Private Sub _RegistryRowsFinancial_ListView_ObjectReloaded(ByVal sender As Object, ByVal e As ObjectManipulatingEventArgs)
        Dim _currObject As RegistryHeader = TryCast(e.Object, RegistryHeader)
        ' Works like the change handler, applied to a reloaded object.
        Dim _currObjectRegistryRows As RegistryRowsFinancial = TryCast(e.Object, RegistryRowsFinancial)
        If _currObject IsNot Nothing Then
            Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancial(_currObject)
        End If
        If _currObjectRegistryRows IsNot Nothing Then
            Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancial(_currObjectRegistryRows.RegistryHeader)
        End If
    End Sub
    Private Sub _RegistryRowsFinancial_ListView_ObjectSaved(ByVal sender As Object, ByVal e As ObjectManipulatingEventArgs)
        Dim _currObject As RegistryHeader = TryCast(e.Object, RegistryHeader)
        ' Works like the change handler, applied to a saved object.
        Dim _currObjectRegistryRows As RegistryRowsFinancial = TryCast(e.Object, RegistryRowsFinancial)
        If _currObject IsNot Nothing Then
            Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancial(_currObject)
        End If
        If _currObjectRegistryRows IsNot Nothing Then
            Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancial(_currObjectRegistryRows.RegistryHeader)
        End If
    End Sub
    Private Sub _RegistryRowsFinancial_ListView_ObjectDeleted(ByVal sender As Object, ByVal e As ObjectsManipulatingEventArgs)
        ' An empty deleted collection leaves both commands as they are.
        If e.Objects.Count > 0 Then
            Dim _currObjectId As Object = Nothing
            ' Only the last object of the deleted collection decides the outcome.
            For Each _obj As Object In e.Objects
                _currObjectId = _obj
            Next
            ' Whether the last deleted object is a header or a row selects which of the two
            ' branches below runs.
            Dim _currObject As RegistryHeader = TryCast(_currObjectId, RegistryHeader)
            Dim _currObjectRegistryRows As RegistryRowsFinancial = TryCast(_currObjectId, RegistryRowsFinancial)
            If _currObject IsNot Nothing Then
                Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancial(_currObject)
            End If
            If _currObjectRegistryRows IsNot Nothing Then
                Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancial(_currObjectRegistryRows.RegistryHeader)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recomputes both commands for one header. Each command is first switched off and then
    ''' switched on only when every check passes, so any failed check leaves it off.
    ''' </summary>
    Private Sub Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancial(ByVal _RegistryHeader As RegistryHeader)
        ' Without a header or a current step, both commands keep their present state.
        If _RegistryHeader Is Nothing Then Exit Sub
        If _RegistryHeader.CurrentWorkflowSystemSteps Is Nothing Then Exit Sub
        ' Example for New: with step eCheckVAT, an editable header and a remaining amount of -20,
        ' New is shown. With any other step type, New stays off whatever the amount.
        Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
        ' Either eCheckVAT or eCheckVATPlusControlling allows financial rows here. The controlling
        ' controller accepts only eCheckVATPlusControlling.
        If _RegistryHeader.CurrentWorkflowSystemSteps.StepFinancialType = eStepFinancialType.eCheckVAT Or _RegistryHeader.CurrentWorkflowSystemSteps.StepFinancialType = eStepFinancialType.eCheckVATPlusControlling Then
            ' When the header is not editable, New stays off. The same condition also keeps Delete
            ' off below.
            If _RegistryHeader.IsEditable Then
                ' New stays available while any gross amount remains, positive or negative.
                ' Example: remaining 150 shows New, and 0 hides it.
                If Not _RegistryHeader.BruttoAmountRemaining = 0 Then
                    Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
                End If
            End If
        End If
        ' Delete ignores amounts: step type and edit state alone decide.
        Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
        ' Repeats the step-type test used for New. Example: eCheckVATPlusControlling with an
        ' editable header shows Delete even when the remaining amount is 0.
        If _RegistryHeader.CurrentWorkflowSystemSteps.StepFinancialType = eStepFinancialType.eCheckVAT Or _RegistryHeader.CurrentWorkflowSystemSteps.StepFinancialType = eStepFinancialType.eCheckVATPlusControlling Then
            If _RegistryHeader.IsEditable Then
                Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            End If
        End If
    End Sub

#End Region
End Class
