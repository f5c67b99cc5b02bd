Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

''' <summary>
''' The two handlers CustomRoleEditorVC attaches by AddHandler: saving the permission matrix back
''' into the roles' object permissions, and the popup listing the business classes a role's matrix
''' has no row for yet.
''' </summary>
Partial Public Class CustomRoleEditorVC

    ''' <summary>
    ''' Each role's object permissions are replaced by one per matrix row, granting the rights set
    ''' to Allow. The matrix names classes of AlroNix.Module by their short name.
    ''' </summary>
    Private Sub aCustomRoleSave_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs)
        Dim os As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        Dim rows As New XPCollection(Of PermissionMatrix)(os.Session)
        For Each currentRole As Role In New XPCollection(Of Role)(os.Session)
            For Each p As PersistentPermission In currentRole.PersistentPermissions.ToList()
                If TypeOf p.Permission Is ObjectAccessPermission Then os.Delete(p)
            Next
            For Each rec As PermissionMatrix In rows
                If rec.Role IsNot currentRole Then Continue For
                Dim t As Type = FindBusinessType(rec.ObjectType)
                If t Is Nothing Then Continue For
                Dim access As ObjectAccess = ObjectAccess.NoAccess
                If rec.IsCreate = ePermissionType.Allow Then access = access Or ObjectAccess.Create
                If rec.IsRead = ePermissionType.Allow Then access = access Or ObjectAccess.Read
                If rec.IsWrite = ePermissionType.Allow Then access = access Or ObjectAccess.Write
                If rec.IsDelete = ePermissionType.Allow Then access = access Or ObjectAccess.Delete
                If rec.IsNavigate = ePermissionType.Allow Then access = access Or ObjectAccess.Navigate
                currentRole.AddPermission(New ObjectAccessPermission(t, access))
            Next
        Next
        os.CommitChanges()
    End Sub

    ''' <summary>
    ''' Lists, for the role of the first selected matrix row, the business classes it has no row for.
    ''' </summary>
    Private Sub aCreateCustomRoleObjectTypes_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs)
        If View.SelectedObjects.Count = 0 Then Throw New Exception("*Legalább egy sort ki kell választani!")
        Dim currentRole As Role = TryCast(View.SelectedObjects(0), PermissionMatrix).Role
        Dim present As New List(Of String)
        For Each rec As PermissionMatrix In View.CollectionSource.List
            If rec.Role Is currentRole Then present.Add(rec.ObjectType)
        Next
        Dim popupSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim source As New CollectionSource(popupSpace, GetType(CreateCustomRoleObjectTypes))
        For Each t As Type In GetType(AlroNix.Module.AlroNixModule).Assembly.GetTypes().Where(Function(x) GetType(PersistentBase).IsAssignableFrom(x) AndAlso Not x.IsAbstract).OrderBy(Function(x) x.Name)
            If present.Contains(t.Name) Then Continue For
            Dim missing As CreateCustomRoleObjectTypes = popupSpace.CreateObject(Of CreateCustomRoleObjectTypes)()
            missing.Role = popupSpace.GetObject(Of Role)(currentRole)
            missing.MissingObjectType = t.Name
            source.Add(missing)
        Next
        e.View = Application.CreateListView("CreateCustomRoleObjectTypes_ListView", source, False)
    End Sub

    Private Shared Function FindBusinessType(ByVal name As String) As Type
        If String.IsNullOrEmpty(name) Then Return Nothing
        Dim a As Reflection.Assembly = GetType(AlroNix.Module.AlroNixModule).Assembly
        Return If(a.GetType("AlroNix.Module." & name, False), Type.GetType(name, False))
    End Function
End Class
