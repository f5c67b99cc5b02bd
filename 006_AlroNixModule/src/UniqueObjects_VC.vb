' Controls UniqueObjects views: it lets one list view show records marked as deleted, and runs a
' merge action that repoints references. The merge works in a separate object space, so its
' changes reach the database only through that space's single CommitChanges. Persistence
' validation is switched off for the merge and switched back on in the Finally block, whether the
' merge succeeds or fails.
Imports DevExpress.ExpressApp
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Validation
Imports System
Public Class UniqueObjects_VC
    Inherits ViewController
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As IContainer)
        Me.New()
        Container.Add(Me)
    End Sub
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Only the view with this exact ID is affected, and each nested step checks type and null,
        ' so any other collection shape is left untouched.
        If View.Id = "UniqueObjects_ListView_Deleted" Then
            If TypeOf View Is ListView Then
                If Not (CType(View, ListView)).CollectionSource Is Nothing Then
                    If Not (CType(View, ListView)).CollectionSource.Collection Is Nothing Then
                        If TypeOf (CType(View, ListView)).CollectionSource.Collection Is DevExpress.ExpressApp.ProxyCollection Then
                            If Not (CType((CType(View, ListView)).CollectionSource.Collection, DevExpress.ExpressApp.ProxyCollection)).OriginalCollection Is Nothing Then
                                If TypeOf (CType((CType(View, ListView)).CollectionSource.Collection, DevExpress.ExpressApp.ProxyCollection)).OriginalCollection Is XPCollection Then
                                    ' SelectDeleted makes the underlying XPCollection also load
                                    ' objects that are marked deleted but still stored.
                                    CType(CType((CType(View, ListView)).CollectionSource.Collection, DevExpress.ExpressApp.ProxyCollection).OriginalCollection, XPCollection).SelectDeleted = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If


        End If
    End Sub

    Private Sub aMergeUniqueObjects_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aMergeUniqueObjects.Execute
        Try
            Me.Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
            Using xos As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

            For Each uniqueObject As UniqueObjects In View.SelectedObjects
                ' Looks up the first UniqueObjects with the same Name in the new object space; if
                ' none is found, the selected entry is skipped.
                Dim uniqueObjectToRemove As UniqueObjects = xos.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", uniqueObject.Name))
                If Not uniqueObjectToRemove Is Nothing Then

                    ' Objects that reference the selected entry are collected from the new space's
                    ' session, after fetching that entry there by its Oid.
                    For Each referencingObject As Object In xos.Session.CollectReferencingObjects(xos.GetObjectByKey(Of UniqueObjects)(uniqueObject.Oid))
                        Try
                            Dim referencingObjectTypeProperty As Reflection.PropertyInfo() = referencingObject.GetType().GetProperties()
                            For Each param As Reflection.PropertyInfo In referencingObjectTypeProperty
                                ' Matching is by the exact type name, and only properties
                                ' that point at the selected entry are overwritten.
                                If param.PropertyType.Name = "UniqueObjects" AndAlso param.GetValue(referencingObject, Nothing) Is xos.GetObjectByKey(Of UniqueObjects)(uniqueObject.Oid) Then
                                    ' The property is pointed at the found entry, fetched by Oid
                                    ' in the same space so both sides belong to one session.
                                    param.SetValue(referencingObject, xos.GetObjectByKey(Of UniqueObjects)(uniqueObjectToRemove.Oid), Nothing)
                                End If
                            Next
                        Catch ex As Exception
                            ' Rethrowing leaves the loop and the Using block before CommitChanges,
                            ' so nothing from this run is committed, and the outer handler shows
                            ' only the message text.
                            Throw New Exception(ex.Message)
                        End Try

                    Next
                End If
            Next
            xos.CommitChanges()
            End Using


        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            Me.Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
        End Try
    End Sub
End Class
