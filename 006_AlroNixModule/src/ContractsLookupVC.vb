' Pre-fills a Contracts object created from Contracts_LookupListView with the customers of the
' RegistryRowsFinancialControlling row whose property opened that lookup. OnActivated subscribes
' to the New action's ObjectCreated event. The handler looks for the hosting property editor in
' two places, the nested frame's view item and the LinkToLookupViewController's Lookup editor, and
' passes each one it finds to SetupNewObjectFromParent.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule

Partial Public Class ContractsLookupVC
    Inherits ViewController
    Public Sub New()
        Me.TargetObjectType = GetType(Contracts)
        Me.TargetViewType = ViewType.ListView
        Me.TargetViewId = "Contracts_LookupListView"
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        Dim controller As NewObjectViewController = Frame.GetController(Of NewObjectViewController)()
        AddHandler controller.ObjectCreated, AddressOf c_ObjectCreated
    End Sub

    Private Sub c_ObjectCreated(ByVal sender As Object, ByVal e As ObjectCreatedEventArgs)
        If TypeOf Frame Is NestedFrame Then
            ' TryCast yields Nothing when the view item is not a PropertyEditor, and
            ' SetupNewObjectFromParent then does nothing.
            Dim editor As PropertyEditor = TryCast(CType(Frame, NestedFrame).ViewItem, PropertyEditor)
            SetupNewObjectFromParent(e, editor)
        End If
        ' Both sources are checked independently. If both supply an editor,
        ' SetupNewObjectFromParent runs twice and the second call's values are the ones left on
        ' the contract.
        Dim lookupController As LinkToLookupViewController = Frame.GetController(Of LinkToLookupViewController)()
        If lookupController IsNot Nothing AndAlso lookupController.Lookup IsNot Nothing Then
            SetupNewObjectFromParent(e, lookupController.Lookup)
        End If
    End Sub

    Private Sub SetupNewObjectFromParent(ByVal e As ObjectCreatedEventArgs, ByVal editor As PropertyEditor)
        If GetType(Contracts).IsInstanceOfType(e.CreatedObject) Then
            If editor IsNot Nothing AndAlso GetType(RegistryRowsFinancialControlling).IsAssignableFrom((editor.ObjectType)) Then
                Dim _RegistryRowsFinancialControlling As RegistryRowsFinancialControlling = CType(editor.CurrentObject, RegistryRowsFinancialControlling)
                ' Only a customer that is not new in the editor's object space is copied.
                ' GetObject then returns it as an object of the new contract's object space,
                ' because a reference assigned there must belong to that space.
                If Not editor.View.ObjectSpace.IsNewObject(_RegistryRowsFinancialControlling.RegistryHeader.Customers) Then
                    CType(e.CreatedObject, Contracts).Customers = e.ObjectSpace.GetObject(_RegistryRowsFinancialControlling.RegistryHeader.Customers)
                    CType(e.CreatedObject, Contracts).CustomersFrom = e.ObjectSpace.GetObject(CType(_RegistryRowsFinancialControlling.RegistryHeader.CustomersFrom, Customers))
                End If
            End If
        End If
    End Sub



End Class
