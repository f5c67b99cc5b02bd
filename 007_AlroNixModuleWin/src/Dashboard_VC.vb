' Hosts a stored dashboard in either a viewer or a designer detail view and lets the designer
' write its layout back into a BusinessDirectory file record. Activation switches off the save,
' clone and new-object actions for both dashboard views and hooks the matching item's
' ControlCreated event, and deactivation switches the same actions back on. The creation handlers
' copy connection settings from the selected Dashboard object onto the user control and load the
' stored XML through a memory stream. The save action writes the designer's dashboard to an XML
' file in the temp folder and reads it back into a FileData. That FileData goes onto a new
' BusinessDirectory shown in its own view, or onto the record the dashboard already points to.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.DashboardWin
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.Dashboard
Imports DevExpress.DataAccess.Sql
Imports System.IO
Imports System.Xml

Public Class Dashboard_VC

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Register controller actions
        RegisterActions(components)
    End Sub


    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Access and customize the target View control.

        If View.Id = "Dashboard_DetailView_Viewer" Then
            Dim _ModificationsController = Frame.GetController(Of ModificationsController)()
            Dim _CloneObjectViewController = Frame.GetController(Of CloneObjectViewController)()
            Dim _NewObjectViewController = Frame.GetController(Of NewObjectViewController)()

            ' The empty string is the key in each Active list; OnDeactivated sets the same key
            ' back to True, so these calls and those must stay paired.
            _ModificationsController.SaveAction.Active.SetItemValue("", False)
            _ModificationsController.SaveAndCloseAction.Active.SetItemValue("", False)
            _ModificationsController.SaveAndNewAction.Active.SetItemValue("", False)
            _CloneObjectViewController.Active.SetItemValue("", False)
            _NewObjectViewController.Active.SetItemValue("", False)

            Dim dv As DevExpress.ExpressApp.DetailView = TryCast(View, DetailView)
            Dim DashboardViewerViewItem As DevExpress.ExpressApp.Editors.ViewItem
            ' When the layout has no DashboardViewer item, nothing is hooked and the viewer is
            ' never loaded.
            DashboardViewerViewItem = dv.FindItem("DashboardViewer")
            If DashboardViewerViewItem IsNot Nothing Then
                AddHandler DashboardViewerViewItem.ControlCreated, AddressOf DashboardViewer_ViewItem_ControlCreated
            End If
        End If

        ' The designer branch disables the same actions and differs from the viewer branch only in
        ' the item it hooks.
        If View.Id = "Dashboard_DetailView_Designer" Then
            Dim _ModificationsController = Frame.GetController(Of ModificationsController)()
            Dim _CloneObjectViewController = Frame.GetController(Of CloneObjectViewController)()
            Dim _NewObjectViewController = Frame.GetController(Of NewObjectViewController)()

            _ModificationsController.SaveAction.Active.SetItemValue("", False)
            _ModificationsController.SaveAndCloseAction.Active.SetItemValue("", False)
            _ModificationsController.SaveAndNewAction.Active.SetItemValue("", False)
            _CloneObjectViewController.Active.SetItemValue("", False)
            _NewObjectViewController.Active.SetItemValue("", False)

            Dim dv As DevExpress.ExpressApp.DetailView = TryCast(View, DetailView)
            Dim DashboardDesignerViewItem As DevExpress.ExpressApp.Editors.ViewItem
            DashboardDesignerViewItem = dv.FindItem("DashboardDesigner")
            If DashboardDesignerViewItem IsNot Nothing Then
                AddHandler DashboardDesignerViewItem.ControlCreated, AddressOf DashboardDesigner_ViewItem_ControlCreated
            End If

        End If

    End Sub
    Protected Overrides Sub OnDeactivated()

        MyBase.OnDeactivated()
        ' Re-enable the actions that were switched off for the dashboard views.
        If View.Id = "Dashboard_DetailView_Viewer" Or View.Id = "Dashboard_DetailView_Designer" Then
            ' An action's Active list is True only when all its keys are True, so restoring the
            ' empty key re-enables an action only if no other key still holds it off.
            Dim _ModificationsController = Frame.GetController(Of ModificationsController)()
            Dim _CloneObjectViewController = Frame.GetController(Of CloneObjectViewController)()
            Dim _NewObjectViewController = Frame.GetController(Of NewObjectViewController)()

            _ModificationsController.SaveAction.Active.SetItemValue("", True)
            _ModificationsController.SaveAndCloseAction.Active.SetItemValue("", True)
            _ModificationsController.SaveAndNewAction.Active.SetItemValue("", True)
            _CloneObjectViewController.Active.SetItemValue("", True)
            _NewObjectViewController.Active.SetItemValue("", True)

        End If

    End Sub
    Private _DashboardViewer As DashboardViewer
    Private Sub DashboardViewer_ViewItem_ControlCreated(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim DashboardObject As Dashboard = TryCast(View.SelectedObjects(0), Dashboard)
        Dim ControlObject As Object = (TryCast(sender, DevExpress.ExpressApp.Editors.ViewItem)).Control
        Dim DashboardViewerUserControl As DashboardViewerUserControl = TryCast(ControlObject, DashboardViewerUserControl)
        ' DashboardViewer1 is the viewer inside the user control; loading happens only when it is
        ' present.
        _DashboardViewer = (TryCast(ControlObject, DashboardViewerUserControl)).DashboardViewer1

        If _DashboardViewer IsNot Nothing Then
            ' Credentials, server type, server and database are set on the user control before
            ' LoadDashboard runs.
            With DashboardViewerUserControl
                .UserName = DashboardObject.UserName
                .Password = DashboardObject.Password
                .SQLType = DashboardObject.SQLType
                .SQLServer = DashboardObject.SQLServer
                .Database = DashboardObject.Database


            End With
            Dim ByteStream As MemoryStream = New MemoryStream
            DashboardObject.XMLFileData.SaveToStream(ByteStream)
            ' Writing into the MemoryStream leaves its position at the end, so it is rewound to 0;
            ' otherwise the load would start reading past the data.
            ByteStream.Seek(0, SeekOrigin.Begin)

            With _DashboardViewer
                .LoadDashboard(ByteStream)
            End With

        End If
    End Sub

    Private _DashboardDesigner As DashboardDesigner
    Private Sub DashboardDesigner_ViewItem_ControlCreated(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim DashboardObject As Dashboard = TryCast(View.SelectedObjects(0), Dashboard)
        Dim ControlObject As Object = (TryCast(sender, DevExpress.ExpressApp.Editors.ViewItem)).Control
        Dim DashboardDesignerUserControl As DashboardDesignerUserControl = TryCast(ControlObject, DashboardDesignerUserControl)
        _DashboardDesigner = (TryCast(ControlObject, DashboardDesignerUserControl)).DashboardDesigner1

        If _DashboardDesigner IsNot Nothing Then

            ' A new dashboard has no stored XML yet, so the designer starts empty and no
            ' connection settings are copied.
            If DashboardObject.IsNewDashboard = False Then 'Ha ez egy RÉGI dashboard

                With DashboardDesignerUserControl
                    .UserName = DashboardObject.UserName
                    .Password = DashboardObject.Password
                    .SQLType = DashboardObject.SQLType
                    .SQLServer = DashboardObject.SQLServer
                    .Database = DashboardObject.Database
                End With

                Dim ByteStream As MemoryStream = New MemoryStream
                DashboardObject.XMLFileData.SaveToStream(ByteStream)
                ByteStream.Seek(0, SeekOrigin.Begin)

                With _DashboardDesigner
                    .LoadDashboard(ByteStream)
                    ' With ConfirmSaveOnClose off, closing the designer does not prompt; the
                    ' layout is stored only through aDashboard_SaveDashDesForBusinessDirectory.
                    .ConfirmSaveOnClose = False


                End With

            End If

        End If
    End Sub

    Private Sub aDashboard_SaveDashDesForBusinessDirectory_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aDashboard_SaveDashDesForBusinessDirectory.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim DashboardObject As Dashboard = TryCast(View.SelectedObjects(0), Dashboard)
        ' GetTempPath returns the folder with a trailing separator, so a file name can be appended
        ' directly to tb.
        Dim tb As String = System.IO.Path.GetTempPath

        If DashboardObject.IsNewDashboard = True Then 'Ha ez egy ÚJ dashboard

            ' A new dashboard gets a fresh object space, and its unsaved BusinessDirectory is
            ' handed to a new detail view where the user can commit it.
            Dim newObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim BusinessDirectoryObj As BusinessDirectory = New BusinessDirectory(newObjectSpace.Session)
            With BusinessDirectoryObj

                .IsDashBoard = True

                ' With a data source named Sales, tb becomes the temp folder followed by
                ' Sales.xml.
                tb = tb & _DashboardDesigner.SelectedDataSource.Name & ".xml"

                _DashboardDesigner.Dashboard.SaveToXml(tb)
                If System.IO.File.Exists(tb) Then
                    BusinessDirectoryObj.FileData = Nothing
                    ' The file is reloaded only if SaveToXml actually produced it; otherwise
                    ' FileData is left at Nothing.
                    BusinessDirectoryObj.FileData = LoadOtherFile(tb, New DevExpress.Persistent.BaseImpl.FileData(newObjectSpace.Session))
                End If
            End With
            Dim dv As DevExpress.ExpressApp.DetailView
            dv = Application.CreateDetailView(newObjectSpace, "BusinessDirectory_DetailView", True, BusinessDirectoryObj)

            ' Setting CreatedView makes the framework show the new detail view once the action
            ' returns; the Exit Sub that follows skips the commit of the current object space
            ' below.
            e.ShowViewParameters.CreatedView = dv

            Exit Sub
        End If

        'Ha itt vagyok:

        Select Case DashboardObject.Object_Type
            Case GetType(BusinessDirectory)

                ' An existing dashboard records the target type and Oid, and the record is fetched
                ' in the view's own object space so the commit at the end saves the new FileData.
                Dim BusinesDirectoryObj As BusinessDirectory = os.FindObject(Of BusinessDirectory)(CriteriaOperator.Parse("Oid=?", DashboardObject.Object_Oid))

                If Not BusinesDirectoryObj Is Nothing Then 'Ha megtalálásra került FileData
                    ' The temp file reuses the stored file name, so for report.xml LoadOtherFile
                    ' sets FileName back to report.xml.
                    tb = tb & BusinesDirectoryObj.FileData.FileName 'Ez az útvonal

                    _DashboardDesigner.Dashboard.SaveToXml(tb)

                    If System.IO.File.Exists(tb) Then
                        BusinesDirectoryObj.FileData = Nothing
                        BusinesDirectoryObj.FileData = LoadOtherFile(tb, New DevExpress.Persistent.BaseImpl.FileData(os.Session))
                    End If

                End If

            Case Else
                MsgBox("Almafa!")
        End Select
        ' Commits the view's object space, which holds the replaced FileData when a
        ' BusinessDirectory was found.
        os.CommitChanges()
    End Sub
    ''' <summary>
    ''' Reads the file from disk into the given FileData, sets FileName to the bare file name
    ''' without its folder, and returns the same instance so callers can assign it in one statement.
    ''' </summary>
    Private Function LoadOtherFile(_ActFile As String, _FileData As DevExpress.Persistent.BaseImpl.FileData) As DevExpress.Persistent.BaseImpl.FileData

        Dim fs As New FileStream(_ActFile, FileMode.Open, FileAccess.Read)
        Dim drTemp As StreamReader = New StreamReader(fs)
        fs.Seek(0, SeekOrigin.Begin)
        _FileData.LoadFromStream(_ActFile, fs)
        _FileData.FileName = Path.GetFileName(_ActFile)
        drTemp.Close()
        fs.Close()
        Return _FileData
    End Function

    Private Sub GetXMLInfo(_FileName As String)
        Dim textXmlReader As XmlTextReader = New XmlTextReader("books.xml")
        textXmlReader.XmlResolver = Nothing

        While textXmlReader.Read()
            Select Case textXmlReader.NodeType
                Case XmlNodeType.Element
                    Console.Write("<" + textXmlReader.Name)
                    Console.WriteLine(">")
                    Exit Select
                Case XmlNodeType.Text
                    Console.WriteLine(textXmlReader.Value)
                    Exit Select
                Case XmlNodeType.EndElement
                    Console.Write("</" + textXmlReader.Name)
                    Console.WriteLine(">")
                    Exit Select
            End Select
        End While

        Console.ReadLine()
    End Sub


End Class
