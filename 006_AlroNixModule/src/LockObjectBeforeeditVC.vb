' Enforces record locking for classes whose model sets LockObjectBeforeEdit. In a list view it
' hooks the processing of the selected item, so opening a record first asks LockingModule to lock
' it for the current user. If the lock fails, opening is cancelled and a message is shown. When a
' detail view deactivates, the controller releases the lock on its object. Each lock and unlock
' runs in its own object space and unit of work, which are disposed afterwards.
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo

Partial Public Class LockObjectBeforeeditVC
    Inherits ViewController
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        If TypeOf View Is ListView Then
            Dim lv As ListView = TryCast(View, ListView)
            Dim mc As IModelClass = CType(lv.Model, IModelObjectView).ModelClass
            ' The class node must implement IModelClassAllowSort. If TryCast returns Nothing,
            ' reading LockObjectBeforeEdit throws.
            If TryCast(mc, IModelClassAllowSort).LockObjectBeforeEdit Then
                ' The handler is attached only when the flag is on, and OnDeactivated checks the
                ' same flag before removing it. This keeps attaching and detaching paired as long
                ' as the model does not change in between.
                AddHandler Frame.GetController(Of ListViewProcessCurrentObjectController)().CustomProcessSelectedItem, AddressOf ListView_CustomProcessSelectedItem
            End If
        End If

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If TypeOf View Is DetailView Then
            ' A fresh object space lets the current user be loaded into it. The unit of work
            ' shares that space's data layer and is what LockingModule receives for the unlock.
            Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim unitOfWork As UnitOfWork = New UnitOfWork(objectSpace.Session.DataLayer)
            Dim currentUser As User = objectSpace.GetObject(Of User)(TryCast(DevExpress.ExpressApp.SecuritySystem.CurrentUser, User))
            Dim detailView As DetailView = TryCast(View, DetailView)
            Dim mc As IModelClass = CType(detailView.Model, IModelObjectView).ModelClass
            If TryCast(mc, IModelClassAllowSort).LockObjectBeforeEdit Then
                ' Only the first selected object is unlocked, and nothing is released when the
                ' selection is empty. Oid is read by late binding and passed as text, so it must
                ' match the key used when locking in ListView_CustomProcessSelectedItem.
                If View.SelectedObjects.Count > 0 Then
                    Dim lockSubject As Object = View.SelectedObjects(0)
                    LockingModule.UnLockObject(unitOfWork, mc.TypeInfo.Type, lockSubject.Oid.ToString(), currentUser)
                End If
            End If
            unitOfWork.Dispose()
            objectSpace.Dispose()
        End If

        If TypeOf View Is ListView Then
            Dim lv As ListView = TryCast(View, ListView)
            Dim mc As IModelClass = CType(lv.Model, IModelObjectView).ModelClass
            If TryCast(mc, IModelClassAllowSort).LockObjectBeforeEdit Then
                RemoveHandler Frame.GetController(Of ListViewProcessCurrentObjectController)().CustomProcessSelectedItem, AddressOf ListView_CustomProcessSelectedItem
            End If
        End If

    End Sub

    ''' <summary>
    ''' Tries to lock the first selected object before the list view processes it. If locking fails,
    ''' it marks the event handled so the default processing, which opens the object, does not run.
    ''' </summary>
    Private Sub ListView_CustomProcessSelectedItem(ByVal sender As Object, ByVal e As CustomProcessListViewSelectedItemEventArgs)
        Dim objectSpace As XPObjectSpace = Nothing
        Dim unitOfWork As UnitOfWork = Nothing
        Try
            objectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            unitOfWork = New UnitOfWork(objectSpace.Session.DataLayer)
            Dim currentUser As User = objectSpace.GetObject(Of User)(TryCast(DevExpress.ExpressApp.SecuritySystem.CurrentUser, User))
            Dim lv As ListView = TryCast(View, ListView)
            Dim mc As IModelClass = CType(lv.Model, IModelObjectView).ModelClass
            ' Assumes at least one object is selected. With none, the index throws and the Catch
            ' below cancels processing and shows the error message.
            Dim lockSubject As Object = View.SelectedObjects(0)
            Dim isLocked As Boolean = LockingModule.LockObject(unitOfWork, mc.TypeInfo.Type, lockSubject.Oid.ToString(), currentUser)
            If Not isLocked Then
                ' Setting Handled cancels the standard processing; the cast relies on the event
                ' args deriving from HandledEventArgs.
                CType(e, System.ComponentModel.HandledEventArgs).Handled = True
                ' The lock holder is looked up by ObjectKey alone, in the object space rather than
                ' the unit of work. When no record is found, processing is still cancelled but no
                ' message is shown.
                Dim qryLocking As LockingObject = objectSpace.FindObject(Of LockingObject)(CriteriaOperator.Parse("ObjectKey=?", lockSubject.Oid.ToString()))
                If qryLocking IsNot Nothing Then
                    ' The model's error string is a format string: {0} receives the holder's full
                    ' name and {1} the lock record's ObjectCreated value. The holder's User must
                    ' cast to Person.
                    MsgBox(String.Format(TryCast(mc, IModelClassAllowSort).LockObjectBeforeEditErrorString, CType(qryLocking.User, Person).FullName, qryLocking.ObjectCreated), MsgBoxStyle.Critical, "Hiba!")
                Else
                End If
            End If
        Catch ex As Exception
            ' Any exception here, such as a failed cast or an empty selection, also cancels
            ' processing, so the object is not opened without a lock.
            CType(e, System.ComponentModel.HandledEventArgs).Handled = True
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        Finally
            ' Both objects are disposed whether or not locking succeeded. The Nothing checks cover
            ' a failure that happens before they were created.
            If unitOfWork IsNot Nothing Then unitOfWork.Dispose()
            If objectSpace IsNot Nothing Then objectSpace.Dispose()
        End Try
    End Sub


End Class
