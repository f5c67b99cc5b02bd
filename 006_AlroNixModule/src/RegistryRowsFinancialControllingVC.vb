' Controller that switches the New and Delete actions on and off by view id and offers two actions
' of its own. In the registry header's nested financial controlling list, it checks the owning
' header once at activation. It then checks again after every change, reload, save or delete in
' the view's object space. The handlers and action states set in OnActivated are removed or
' restored in OnDeactivated for the same view ids. The no-task action builds its list in memory
' from a query, not from a database filter.
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Public Class RegistryRowsFinancialControllingVC
    Inherits ViewController

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.


        If View.Id Like "RegistryRowsFinancialControlling_ListView_Reinvoice*" Then


            ' Like with the trailing asterisk matches every view id that starts with this prefix,
            ' so all reinvoice list variants lose New and Delete. OnDeactivated sets the same
            ' empty-key item back to True.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
        End If

        If View.Id = "RegistryHeader_RegistryRowsFinancialControlling_ListView" Then

            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            ' The same delegates are removed in OnDeactivated. Without that removal, the object
            ' space would keep calling this controller after the view closes.
            AddHandler View.ObjectSpace.ObjectChanged, AddressOf _RegistryRowsFinancialControlling_ListView_ObjectChanged
            AddHandler View.ObjectSpace.ObjectReloaded, AddressOf _RegistryRowsFinancialControlling_ListView_ObjectReloaded
            AddHandler View.ObjectSpace.ObjectSaved, AddressOf _RegistryRowsFinancialControlling_ListView_ObjectSaved
            AddHandler View.ObjectSpace.ObjectDeleted, AddressOf _RegistryRowsFinancialControlling_ListView_ObjectDeleted
            ' In the nested list, the collection source's MasterObject is the owning header.
            ' Checking it here sets the action state before any object space event arrives.
            Dim _source As PropertyCollectionSource = TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource)
            If _source IsNot Nothing Then
                Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancialControlling(TryCast(_source.MasterObject, RegistryHeader))
            End If
        End If


        If View.Id = "RegistryHeader_ListView_Subcontractor" Then


            ' Hides this controller's own no-task action while the subcontractor header list is
            ' shown. OnDeactivated turns it back on.
            Frame.GetController(Of RegistryRowsFinancialControllingVC).aViewRegistryNoTask.Active.SetItemValue("", False)


        End If

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()


        If View.Id Like "RegistryRowsFinancialControlling_ListView_Reinvoice*" Then


            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)

        End If

        If View.Id = "RegistryHeader_RegistryRowsFinancialControlling_ListView" Then

            RemoveHandler View.ObjectSpace.ObjectChanged, AddressOf _RegistryRowsFinancialControlling_ListView_ObjectChanged
            RemoveHandler View.ObjectSpace.ObjectReloaded, AddressOf _RegistryRowsFinancialControlling_ListView_ObjectReloaded
            RemoveHandler View.ObjectSpace.ObjectSaved, AddressOf _RegistryRowsFinancialControlling_ListView_ObjectSaved
            RemoveHandler View.ObjectSpace.ObjectDeleted, AddressOf _RegistryRowsFinancialControlling_ListView_ObjectDeleted
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If


        If View.Id = "RegistryHeader_ListView_Subcontractor" Then


            Frame.GetController(Of RegistryRowsFinancialControllingVC).aViewRegistryNoTask.Active.SetItemValue("", True)
        End If

    End Sub


    Private Sub aOpenContractRows_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aOpenContractRows.Execute
        ' Works only on the first selected row. The contract is reached through the row's
        ' ContractRows, then fetched again with GetObject into a new object space. This lets the
        ' detail view edit separately from this list's object space.
        Dim _currObjtl As RegistryRowsFinancialControlling = TryCast(View.SelectedObjects(0), RegistryRowsFinancialControlling)
        Dim objectSpace_View As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(objectSpace_View, objectSpace_View.GetObject(Of Contracts)(_currObjtl.ContractRows.Contracts))
    End Sub

#Region "RegistryHeader_RegistryRowsFinancialControlling_ListView"
    Private Sub RegistryHeader_RegistryRowsFinancialControlling_ListView_MasterObjectChanged(ByVal sender As Object, ByVal e As DevExpress.Xpo.ObjectChangeEventArgs)
        Dim _currObject As RegistryHeader = TryCast(e.Object, RegistryHeader)
        Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancialControlling(_currObject)

    End Sub
    ''' <summary>
    ''' The event fires for headers and for rows. Either way, the owning header is checked again, so
    ''' the action state follows edits such as amount changes.
    ''' </summary>
    Private Sub _RegistryRowsFinancialControlling_ListView_ObjectChanged(ByVal sender As Object, ByVal e As ObjectChangedEventArgs)
        Dim _currObject As RegistryHeader = TryCast(e.Object, RegistryHeader)
        Dim _currObjectRegistryRows As RegistryRowsFinancialControlling = TryCast(e.Object, RegistryRowsFinancialControlling)
        If _currObject IsNot Nothing Then
            Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancialControlling(_currObject)
        End If
        If _currObjectRegistryRows IsNot Nothing Then
            Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancialControlling(_currObjectRegistryRows.RegistryHeader)
        End If
    End Sub
    ''' <summary>
    ''' Same header-or-row dispatch as the change handler, run after an object is reloaded from the
    ''' database.
    ''' </summary>
    Private Sub _RegistryRowsFinancialControlling_ListView_ObjectReloaded(ByVal sender As Object, ByVal e As ObjectManipulatingEventArgs)
        Dim _currObject As RegistryHeader = TryCast(e.Object, RegistryHeader)
        Dim _currObjectRegistryRows As RegistryRowsFinancialControlling = TryCast(e.Object, RegistryRowsFinancialControlling)
        If _currObject IsNot Nothing Then
            Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancialControlling(_currObject)
        End If
        If _currObjectRegistryRows IsNot Nothing Then
            Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancialControlling(_currObjectRegistryRows.RegistryHeader)
        End If
    End Sub
    ''' <summary>
    ''' Same dispatch after saving, so the action state reflects the header's saved amounts and
    ''' workflow step.
    ''' </summary>
    Private Sub _RegistryRowsFinancialControlling_ListView_ObjectSaved(ByVal sender As Object, ByVal e As ObjectManipulatingEventArgs)
        Dim _currObject As RegistryHeader = TryCast(e.Object, RegistryHeader)
        Dim _currObjectRegistryRows As RegistryRowsFinancialControlling = TryCast(e.Object, RegistryRowsFinancialControlling)
        If _currObject IsNot Nothing Then
            Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancialControlling(_currObject)
        End If
        If _currObjectRegistryRows IsNot Nothing Then
            Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancialControlling(_currObjectRegistryRows.RegistryHeader)
        End If
    End Sub
    ''' <summary>
    ''' The loop leaves only the last element of e.Objects in the variable, so only the last deleted
    ''' object decides which header is checked.
    ''' </summary>
    Private Sub _RegistryRowsFinancialControlling_ListView_ObjectDeleted(ByVal sender As Object, ByVal e As ObjectsManipulatingEventArgs)
        If e.Objects.Count > 0 Then
            Dim _currObjectId As Object = Nothing
            For Each _obj As Object In e.Objects
                _currObjectId = _obj
            Next
            Dim _currObject As RegistryHeader = TryCast(_currObjectId, RegistryHeader)
            Dim _currObjectRegistryRows As RegistryRowsFinancial = TryCast(_currObjectId, RegistryRowsFinancial)
            If _currObject IsNot Nothing Then
                Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancialControlling(_currObject)
            End If
            If _currObjectRegistryRows IsNot Nothing Then
                Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancialControlling(_currObjectRegistryRows.RegistryHeader)
            End If
        End If
    End Sub

    ''' <summary>
    ''' New is first disabled and is enabled only when all of these hold: the step type is
    ''' eCheckVATPlusControlling, the header is editable, the brutto remaining is exactly 0, the HUF
    ''' brutto total is non-zero, and the netto remaining is non-zero. For example, brutto remaining
    ''' 0, HUF total 1000 and netto remaining 200 show New; netto remaining 0 hides it. Delete needs
    ''' only the step type and editability. A Nothing header or step returns early and leaves the
    ''' previous state.
    ''' </summary>
    Private Sub Action_NEW_DELETE_Hide_RegistryHeader_RegistryRowsFinancialControlling(ByVal _RegistryHeader As RegistryHeader)
        If _RegistryHeader Is Nothing Then Exit Sub
        If _RegistryHeader.CurrentWorkflowSystemSteps Is Nothing Then Exit Sub
        Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
        If _RegistryHeader.CurrentWorkflowSystemSteps.StepFinancialType = eStepFinancialType.eCheckVATPlusControlling Then
            If _RegistryHeader.IsEditable Then
                ' And, unlike AndAlso, evaluates both comparisons. The amounts are compared for
                ' exact equality with 0.0.
                If _RegistryHeader.BruttoAmountRemaining = 0.0 And _RegistryHeader.F_AmountBruttoHUF <> 0.0 Then
                    If _RegistryHeader.NettoAmountRemaining <> 0.0 Then
                        Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
                    End If
                End If
            End If
        End If
        Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
        If _RegistryHeader.CurrentWorkflowSystemSteps.StepFinancialType = eStepFinancialType.eCheckVATPlusControlling Then
            If _RegistryHeader.IsEditable Then
                Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            End If
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Lists accepted eAccount registry headers whose current workflow step is not the last one.
    ''' Only headers with no task in InProgress, NotStarted or WaitingForSomeoneElse are kept.
    ''' </summary>
    Private Sub aViewRegistryNoTask_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewRegistryNoTask.Execute
        Dim objectsp As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim crSrc As CollectionSource = New CollectionSource(objectsp, GetType(RegistryHeader))
        ' The criterion 1=2 matches nothing, so the source loads no rows by itself. Its contents
        ' are only the headers added in the loop below.
        crSrc.BeginUpdateCriteria()
        crSrc.Criteria.Clear()
        crSrc.Criteria("First") = CriteriaOperator.Parse("1=2")
        crSrc.EndUpdateCriteria()

        Dim colreg As New DevExpress.Xpo.XPCollection(Of RegistryHeader)(objectsp.Session, CriteriaOperator.Parse("RegistryType.RegistryMainType='eAccount' and RegistryAcceptState='eAccept' and CurrentWorkflowSystemSteps.IsLastStep=False"))
        For Each currObj As RegistryHeader In colreg
            ' This runs one task lookup per candidate header. A header is kept only when the
            ' lookup finds no open task.
            Dim task As RegistryTasks = objectsp.FindObject(Of RegistryTasks)(CriteriaOperator.Parse("RegistryHeader=? and Status in ('InProgress','NotStarted','WaitingForSomeoneElse')", currObj))
            If task Is Nothing Then
                crSrc.Add(currObj)
            End If
        Next

        ' The final argument makes the list view a root view built on the filled collection
        ' source.
        e.ShowViewParameters.CreatedView = Application.CreateListView("RegistryHeader_ListView_NoTask", crSrc, True)
    End Sub


End Class
