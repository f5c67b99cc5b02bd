' Adds commands to the business directory views: open an attached document, open its dashboard in
' viewer or designer mode, start a new dashboard, clone entries, and add or remove links between
' entries and roles. Stored files reach disk only through TempFilePath, which keeps them inside
' the temp folder. Cloning writes the file there and reads it back through LoadOtherFile. Role
' linking uses a popup role list, Role_ListView_BusinessDirectory. While that list is the current
' view, OnActivated and OnDeactivated switch the clone command off and back on.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System.IO
Partial Public Class BusinessDirectory_VC
    Inherits DevExpress.ExpressApp.ViewController
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' When this controller runs in the role-picker list, the clone controller is switched off with
    ''' an empty-key Active entry, so cloning can't be offered inside the popup.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If Me.View.Id = "Role_ListView_BusinessDirectory" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If
    End Sub
    ''' <summary>
    ''' Clears the same empty-key Active entry that OnActivated set to False, so the clone
    ''' controller is available again in other views.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If Me.View.Id = "Role_ListView_BusinessDirectory" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If
    End Sub
    ''' <summary>
    ''' Uses only the first selected entry. Any exception, including an empty selection or a missing
    ''' file, is shown in a message box instead of being passed on.
    ''' </summary>
    Private Sub aBusinessDirectory_OppenDocument_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBusinessDirectory_OppenDocument.Execute
        Try
            Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim bd As BusinessDirectory = TryCast(Me.View.SelectedObjects(0), BusinessDirectory)
            ProcessDocument(bd.FileData)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the stored content to a temp file named after the stored file name, then lets the
    ''' shell open it with the program registered for its extension.
    ''' </summary>
    Private Sub ProcessDocument(_DocumentFile As DevExpress.Persistent.BaseImpl.FileData)
        Dim file As String = TempFilePath(_DocumentFile.FileName)
        Dim tempStream As Stream = New FileStream(file, FileMode.Create)
        _DocumentFile.SaveToStream(tempStream)
        tempStream.Close()
        ' The extension is compared in upper case without the dot, so "report.xml" and
        ' "REPORT.Xml" both match. Files that match are written to disk but not launched.
        If Path.GetExtension(file).Replace(".", "").ToUpper = "XML" Then
        Else
            System.Diagnostics.Process.Start(file)
        End If
    End Sub

    ''' <summary>
    ''' Keeps only the last segment of the given name and puts it in the temp folder. For example,
    ''' "..\x\report.pdf" becomes &lt;temp&gt;\report.pdf.
    ''' </summary>
    Private Function TempFilePath(_FileName As String) As String
        Dim baseDir As String = Path.GetFullPath(Path.GetTempPath()).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        Dim fullPath As String = Path.GetFullPath(Path.Combine(baseDir, Path.GetFileName(_FileName)))
        Dim parentDir As String = Path.GetDirectoryName(fullPath)
        ' If the name is "..", GetFileName leaves it as is and GetFullPath resolves to the temp
        ' folder's parent. Its parent then no longer equals baseDir, so an IOException is thrown.
        ' The comparison ignores trailing separators and letter case.
        If parentDir Is Nothing OrElse Not String.Equals(parentDir.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar), baseDir, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException("Invalid file name: " & _FileName)
        End If
        Return fullPath
    End Function
    ''' <summary>
    ''' Builds an unsaved Dashboard in a new object space from the first selected entry's connection
    ''' settings. GetObject brings the entry's FileData into that space so the detail view can use
    ''' it.
    ''' </summary>
    Private Sub aBusinessDirectory_OpenDashboardWithViewer_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBusinessDirectory_OpenDashboardWithViewer.Execute
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace
        Dim bd As BusinessDirectory = TryCast(Me.View.SelectedObjects(0), BusinessDirectory)
        Dim Obj As New Dashboard(os.Session) With {
            .DashboardViewMode = DashboardViewMode.Viewer,
            .UserName = bd.DashBoard_UserName,
            .Password = bd.DashBoard_Password,
            .SQLServer = bd.DashBoard_Server,
            .Database = bd.DashBoard_Database,
            .XMLFileData = os.GetObject(bd.FileData),
            .SQLType = bd.SQLType
        }
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "Dashboard_DetailView_Viewer", True, Obj)
    End Sub

    ''' <summary>
    ''' Same as the viewer action, but opens in Designer mode. It also records the entry's Oid and
    ''' type on the dashboard.
    ''' </summary>
    Private Sub aBusinessDirectory_OpenDashboardWithDesigner_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBusinessDirectory_OpenDashboardWithDesigner.Execute
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace
        Dim bd As BusinessDirectory = TryCast(Me.View.SelectedObjects(0), BusinessDirectory)
        Dim Obj As New Dashboard(os.Session) With {
            .DashboardViewMode = DashboardViewMode.Designer,
            .UserName = bd.DashBoard_UserName,
            .Password = bd.DashBoard_Password,
            .SQLServer = bd.DashBoard_Server,
            .Database = bd.DashBoard_Database,
            .XMLFileData = os.GetObject(bd.FileData),
            .SQLType = bd.SQLType,
            .Object_Oid = bd.Oid.ToString,
            .Object_Type = GetType(BusinessDirectory)
        }
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "Dashboard_DetailView_Designer", True, Obj)
    End Sub


    ''' <summary>
    ''' The role list gets its own object space, so the roles chosen there are separate instances
    ''' from the ones this view's object space holds.
    ''' </summary>
    Private Sub aBusinessDirectory_SetRoleDisabled_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aBusinessDirectory_SetRoleDisabled.CustomizePopupWindowParams
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace
        Dim cs As DevExpress.ExpressApp.CollectionSource = New DevExpress.ExpressApp.CollectionSource(os, GetType(Role))
        e.View = Application.CreateListView("Role_ListView_BusinessDirectory", cs, True)
    End Sub

    ''' <summary>
    ''' For each pair of chosen role and selected entry, adds a BusinessDirectory_Roles link in this
    ''' view's object space, then commits once after the loops.
    ''' </summary>
    Private Sub aBusinessDirectory_SetRoleDisabled_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aBusinessDirectory_SetRoleDisabled.Execute
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        For Each r As Role In e.PopupWindow.View.SelectedObjects
            For Each bd As BusinessDirectory In Me.View.SelectedObjects
                ' The True argument makes the search include uncommitted objects, so a pair
                ' already created earlier in this loop is skipped as well. The role is fetched
                ' again by Oid to bring it into this space.
                If os.FindObject(Of BusinessDirectory_Roles)(CriteriaOperator.Parse("BusinessDirectory=? AND Role=?", bd, os.GetObjectByKey(Of Role)(r.Oid)), True) IsNot Nothing Then Continue For
                Dim obd_Role As New BusinessDirectory_Roles(os.Session) With {
                    .BusinessDirectory = bd,
                    .Role = os.GetObjectByKey(Of Role)(r.Oid)
                }
            Next
        Next
        os.CommitChanges()
    End Sub
    ''' <summary>
    ''' Builds the same role-picker list as the add-link action, in a fresh object space.
    ''' </summary>
    Private Sub aBusinessDirectory_SetRoleEnabled_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aBusinessDirectory_SetRoleEnabled.CustomizePopupWindowParams
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace
        Dim cs As DevExpress.ExpressApp.CollectionSource = New DevExpress.ExpressApp.CollectionSource(os, GetType(Role))
        e.View = Application.CreateListView("Role_ListView_BusinessDirectory", cs, True)
    End Sub
    ''' <summary>
    ''' Gathers the existing link for each pair of role and entry, then deletes them all in one call
    ''' and commits. Pairs with no link are ignored.
    ''' </summary>
    Private Sub aBusinessDirectory_SetRoleEnabled_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aBusinessDirectory_SetRoleEnabled.Execute
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim l As New ArrayList
        For Each r As Role In e.PopupWindow.View.SelectedObjects
            For Each bd As BusinessDirectory In Me.View.SelectedObjects
                Dim obd_Role As BusinessDirectory_Roles = os.FindObject(Of BusinessDirectory_Roles)(CriteriaOperator.Parse("BusinessDirectory=? AND Role=?", bd, os.GetObjectByKey(Of Role)(r.Oid)))
                If obd_Role IsNot Nothing Then
                    l.Add(obd_Role)
                End If
            Next
        Next
        os.Delete(l)
        os.CommitChanges()
    End Sub

    ''' <summary>
    ''' Each selected entry gets a copy in a new object space. The copy has the same parent, the
    ''' short name plus " Másolat", and the listed fields copied one by one. Role links are not
    ''' copied. Everything is committed together, and the space is then disposed.
    ''' </summary>
    Private Sub aBusinessDirectory_Clone_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aBusinessDirectory_Clone.Execute
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace
        For Each bd As BusinessDirectory In Me.View.SelectedObjects
            Dim new_bd As BusinessDirectory = New BusinessDirectory(os.Session) With {
                .BusinessDirectory_Parent = os.GetObject(bd.Parent),
                .ShortName = bd.ShortName & " Másolat",
                .IsFolder = bd.IsFolder
            }
            ' The attachment is copied by writing it to a temp file and loading it into a new
            ' FileData in the new space, so the copy never shares the original FileData object.
            If bd.FileData IsNot Nothing Then
                Dim _ActFile As String = TempFilePath(bd.FileData.FileName)
                Dim actstream As Stream = New FileStream(_ActFile, FileMode.Create, FileAccess.Write)
                bd.FileData.SaveToStream(actstream)
                actstream.Close()
                new_bd.FileData = Nothing
                new_bd.FileData = Me.LoadOtherFile(_ActFile, New DevExpress.Persistent.BaseImpl.FileData(os.Session))
            Else
                new_bd.FileData = Nothing
            End If

            new_bd.FileCreated = bd.FileCreated
            new_bd.FileModified = bd.FileModified
            new_bd.Completed = bd.Completed
            new_bd.TaskDescription = bd.TaskDescription
            new_bd.EMail_Sender = bd.EMail_Sender
            new_bd.Email_Copy = bd.Email_Copy
            new_bd.IsDashBoard = bd.IsDashBoard
            new_bd.DashBoard_Server = bd.DashBoard_Server
            new_bd.DashBoard_Database = bd.DashBoard_Database
            new_bd.DashBoard_UserName = bd.DashBoard_UserName
            new_bd.DashBoard_Password = bd.DashBoard_Password
            new_bd.SQLType = bd.SQLType
        Next
        os.CommitChanges()
        os.Dispose()

    End Sub

    ''' <summary>
    ''' Reads the temp file into the given FileData and sets its name to the file's name without the
    ''' folder. The given object is returned so the caller can assign it in one expression.
    ''' </summary>
    Private Function LoadOtherFile(_ActFile As String, _FileData As DevExpress.Persistent.BaseImpl.FileData) As DevExpress.Persistent.BaseImpl.FileData
        Dim actstream As New FileStream(_ActFile, FileMode.Open, FileAccess.Read)
        Dim actreader As New StreamReader(actstream)
        actstream.Seek(0, SeekOrigin.Begin)
        _FileData.LoadFromStream(_ActFile, actstream)
        _FileData.FileName = System.IO.Path.GetFileName(_ActFile)
        actreader.Close()
        actstream.Close()
        Return _FileData
    End Function

    ''' <summary>
    ''' Opens a blank dashboard in Designer mode, marked as new, with no connection settings or
    ''' file. It isn't committed here.
    ''' </summary>
    Private Sub aBusinessDirectory_NewDashboard_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aBusinessDirectory_NewDashboard.Execute
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace
        Dim Obj As Dashboard = New Dashboard(os.Session) With {
            .DashboardViewMode = DashboardViewMode.Designer,
            .IsNewDashboard = True
        }
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "Dashboard_DetailView_Designer", True, Obj)
    End Sub
End Class
