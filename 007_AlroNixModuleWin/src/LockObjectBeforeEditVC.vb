' For list views, intercepts opening an object so that classes whose model node has
' LockObjectBeforeEdit set are locked for the current user before they open. OnActivated
' subscribes to the OpenObjectController's CustomOpenObject event and OnDeactivated unsubscribes,
' both under the same ListView test, so the handler is attached only while a list view is active.
' The lock goes through LockingModule.LockObject in its own UnitOfWork. If locking fails, opening
' is cancelled and the lock holder's name and lock time are shown using the model's error format
' string.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Win.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering

Public Class LockObjectBeforeEditVC
    Inherits ViewController
    Private components As IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'A Windows.Forms-("Windows Form") összetevők tervező minőségű támogatási feltételeihez szükséges.
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If TypeOf View Is ListView Then
            Dim LstView As ListView = TryCast(View, ListView)
            Dim ObjectType As DevExpress.ExpressApp.Model.IModelClass = LstView.Model.ModelClass
            AddHandler Me.Frame.GetController(Of OpenObjectController).CustomOpenObject, AddressOf ListView_CustomOpenObject
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        If TypeOf View Is ListView Then
            RemoveHandler Me.Frame.GetController(Of OpenObjectController).CustomOpenObject, AddressOf ListView_CustomOpenObject
        End If
        MyBase.OnDeactivated()
    End Sub
    Private Sub ListView_CustomOpenObject(ByVal sender As Object, ByVal e As CustomOpenObjectEventArgs)
        Try
            Using ObjectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
            ' The UnitOfWork shares the object space's data layer but is a separate session, so
            ' the lock is written independently of the object space.
            Using uow As New UnitOfWork(ObjectSpace.Session.DataLayer)
            Dim _User As User = ObjectSpace.GetObject(Of User)(TryCast(DevExpress.ExpressApp.SecuritySystem.CurrentUser, User))
            Dim SelectedObject As Object = e.ObjectToOpen
            Dim Result As Boolean

            ' The BO model node is cast to IModelClassAllowSort, which carries both the lock flag
            ' and the message format used below; classes without the flag open normally.
            If TryCast(Application.Model.BOModel.GetNode(e.ObjectToOpen.GetType.FullName), IModelClassAllowSort).LockObjectBeforeEdit Then
                Result = LockingModule.LockObject(uow, e.ObjectToOpen.GetType, SelectedObject.Oid.ToString, _User)
                If Result = False Then
                    ' Handled is set before throwing so the default open is skipped even if the
                    ' exception were not caught here.
                    e.Handled = True
                    ' The existing lock is found by the object's key string so its owner and
                    ' creation time can fill the message's {0} and {1} placeholders.
                    Dim _LockingObject As LockingObject = ObjectSpace.FindObject(Of LockingObject)(CriteriaOperator.Parse("ObjectKey=?", SelectedObject.Oid.ToString))
                    Throw New Exception(String.Format(TryCast(Application.Model.BOModel.GetNode(e.ObjectToOpen.GetType.FullName), IModelClassAllowSort).LockObjectBeforeEditErrorString, _LockingObject.User.FullName, _LockingObject.ObjectCreated))

                End If
            End If
            End Using
            End Using
        Catch ex As Exception
            ' Any failure, including a refused lock, lands here: opening is suppressed and the
            ' message is shown in a critical box titled "Hiba!".
            e.Handled = True
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Hiba!")
        End Try
    End Sub
End Class
