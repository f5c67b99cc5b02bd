' For the two contract-row list views, blocks in-grid editing of any row already linked to a
' financial-controlling registry row or a certificate-of-contract row, and saves every cell edit
' at once. OnViewControlsCreated caches the grid list editor and hooks the grid's ShowingEditor
' and CellValueChanged events. OnDeactivated unhooks them for the same view ids. Each cell change
' commits the frame view's object space, then runs the RefreshController's refresh action when it
' is active, so the list reloads after the save.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Win.Editors
Public Class ContractRowsFreeVC
    Inherits ViewController(Of ListView)

    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Set in OnViewControlsCreated and read in OnDeactivated to unhook events; it is Nothing when
    ''' the view's editor is not a GridListEditor.
    ''' </summary>
    Private _GridListEditor As GridListEditor

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Same two view ids as the subscription in OnViewControlsCreated, so only handlers that
        ' were actually added are removed.
        If Me.View.Id = "Contracts_ContractRows_ListView" Or Me.View.Id = "ContractRows_ListView_Invoice_Not_MileStone" Then
            If _GridListEditor IsNot Nothing Then
                Dim _GridView As XafGridView
                _GridView = TryCast(_GridListEditor.GridView, XafGridView)
                RemoveHandler _GridView.ShowingEditor, AddressOf _GridView_ShowingEditor
            End If

        End If
        If Me.View.Id = "Contracts_ContractRows_ListView" Or Me.View.Id = "ContractRows_ListView_Invoice_Not_MileStone" Then
            If _GridListEditor IsNot Nothing Then
                RemoveHandler _GridListEditor.GridView.CellValueChanged, AddressOf Contracts_ContractRows_ListView_CellValueChanged
            End If

        End If

        ' Unsubscribe from previously subscribed events and release other references and resources.
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        If Me.View.Id = "Contracts_ContractRows_ListView" Or Me.View.Id = "ContractRows_ListView_Invoice_Not_MileStone" Then


            Dim myListView As ListView = Me.View
            Dim myViewCroll = TryCast(myListView.CollectionSource, PropertyCollectionSource)
            _GridListEditor = TryCast(Me.View.Editor, GridListEditor)
            If _GridListEditor IsNot Nothing Then
                AddHandler _GridListEditor.GridView.CellValueChanged, AddressOf Contracts_ContractRows_ListView_CellValueChanged
            End If

            If _GridListEditor IsNot Nothing Then

                Dim _GridView As XafGridView

                _GridView = TryCast(_GridListEditor.GridView, XafGridView)
                If _GridView IsNot Nothing Then
                    AddHandler _GridView.ShowingEditor, AddressOf _GridView_ShowingEditor
                    'Showing editor

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Cancelling ShowingEditor stops the in-place editor from opening, so every column of a linked
    ''' row stays read-only while unlinked rows remain editable.
    ''' </summary>
    Sub _GridView_ShowingEditor(ByVal sender As Object, ByVal e As CancelEventArgs)
        Dim os As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        Dim cr As ContractRows = TryCast(CType(sender, ColumnView).GetFocusedRow(), ContractRows)
        ' Either link alone locks the row; a row with neither set, or a focused row that is not a
        ' ContractRows, stays editable.
        If cr IsNot Nothing AndAlso (cr.RegistryRowsFinancialControlling IsNot Nothing Or cr.CertificateofContractRows IsNot Nothing) Then
            e.Cancel = True
        End If

    End Sub
    Private Sub Contracts_ContractRows_ListView_CellValueChanged(sender As Object, e As CellValueChangedEventArgs)
        ' A NestedFrame means the list sits inside another view, such as a contract's rows
        ' property; only that path catches errors and shows them in a message box, while in a root
        ' frame exceptions propagate.
        Dim os As NestedFrame = TryCast(Me.Frame, NestedFrame)
        If os IsNot Nothing Then
            Try
                Dim currentView As View
                currentView = Frame.View
                If currentView IsNot Nothing Then
                    ' Commits immediately after each single cell change, so every edit is saved
                    ' without a separate Save action.
                    currentView.ObjectSpace.CommitChanges()
                End If
                ' Refreshing only when the action is active avoids executing a disabled action;
                ' the refresh reloads the list so it shows the values just saved.
                If Frame.GetController(Of RefreshController).RefreshAction.Active = True Then
                    Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        Else
            Me.Frame.View.ObjectSpace.CommitChanges()
            If Frame.GetController(Of RefreshController).RefreshAction.Active = True Then
                Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
            End If
        End If


    End Sub


End Class
