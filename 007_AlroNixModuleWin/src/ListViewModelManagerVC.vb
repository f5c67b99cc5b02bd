' Copies the current list view's model settings either into a central model XML file or into a
' user's stored model in a database. The popup action opens a ListViewCustomization detail view.
' While that detail view is active, an Executing handler on its Accept button checks the input
' first. Execute then saves the view's layout into the application model, writes the whole model
' to a temp XML file and takes the ListView node whose id matches the current view. It puts that
' node into the target, replacing any node with the same id. The file browser action fills
' XMLFileName, and GetConnectionString builds the database connection used in user mode.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Model.Core
Imports DevExpress.ExpressApp.Model.DifferenceStore
Imports DevExpress.ExpressApp.Model.NodeGenerators
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports System.IO

Public Class ListViewModelManagerVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aManageListViewModel = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aListViewModelManager_FileBrowser = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aManageListViewModel
        '
        Me.aManageListViewModel.AcceptButtonCaption = Nothing
        Me.aManageListViewModel.CancelButtonCaption = Nothing
        Me.aManageListViewModel.Caption = "aManage List View Model"
        Me.aManageListViewModel.Category = "Menu"
        Me.aManageListViewModel.ConfirmationMessage = Nothing
        Me.aManageListViewModel.Id = "aManageListViewModel"
        Me.aManageListViewModel.ImageName = Nothing
        Me.aManageListViewModel.Shortcut = Nothing
        Me.aManageListViewModel.Tag = Nothing
        Me.aManageListViewModel.TargetObjectsCriteria = Nothing
        Me.aManageListViewModel.TargetViewId = Nothing
        Me.aManageListViewModel.ToolTip = Nothing
        Me.aManageListViewModel.TypeOfView = GetType(DevExpress.ExpressApp.View)
        '
        'aListViewModelManager_FileBrowser
        '
        Me.aListViewModelManager_FileBrowser.Caption = "aListViewModelManager_FileBrowser"
        Me.aListViewModelManager_FileBrowser.Category = "aListViewModelManager_FileBrowser"
        Me.aListViewModelManager_FileBrowser.ConfirmationMessage = Nothing
        Me.aListViewModelManager_FileBrowser.Id = "aListViewModelManager_FileBrowser"
        Me.aListViewModelManager_FileBrowser.ImageName = Nothing
        Me.aListViewModelManager_FileBrowser.Shortcut = Nothing
        Me.aListViewModelManager_FileBrowser.Tag = Nothing
        Me.aListViewModelManager_FileBrowser.TargetObjectsCriteria = Nothing
        Me.aListViewModelManager_FileBrowser.TargetViewId = ""
        Me.aListViewModelManager_FileBrowser.ToolTip = Nothing
        Me.aListViewModelManager_FileBrowser.TypeOfView = Nothing

    End Sub

    ''' <summary>
    ''' Friend, because OnActivated and OnDeactivated reach the action through Frame.GetController
    ''' instead of Me.
    ''' </summary>
    Friend WithEvents aManageListViewModel As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Private WithEvents aListViewModelManager_FileBrowser As DevExpress.ExpressApp.Actions.SimpleAction

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

#Region "Aktivál, deaktivál, kezel"

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Active is a list of keyed flags and one False item hides the action. Users outside this
        ' role therefore don't see it.
        If Not SecuritySystemHelper.IsUserInRoleCurrentUser("ListViewModelManager") Then
            Frame.GetController(Of ListViewModelManagerVC).aManageListViewModel.Active.SetItemValue("", False)
        End If

        If View.Id = "ListViewCustomization_DetailView" Then
            ' Attached only while the customization dialog's detail view is shown, so the checks
            ' run before Execute.
            AddHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf ListViewCustomization_DetailView_AcceptAction_Executing
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        ' Setting the same key back to True lets the next view in the frame start with the action
        ' visible, and OnActivated checks the role again.
        Frame.GetController(Of ListViewModelManagerVC).aManageListViewModel.Active.SetItemValue("", True)

        If View.Id = "ListViewCustomization_DetailView" Then
            ' Detached under the same condition it was attached, so the handler is never attached
            ' twice.
            RemoveHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf ListViewCustomization_DetailView_AcceptAction_Executing
        End If
    End Sub

#End Region

#Region "aManageListViewModel"

    Private Sub aManageListViewModel_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aManageListViewModel.CustomizePopupWindowParams
        ' A separate object space keeps the new unsaved ListViewCustomization apart from the
        ' current view's data. True makes the popup a root view.
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _ListViewCustomization As ListViewCustomization = _ObjectSpace.CreateObject(Of ListViewCustomization)()
        e.View = Application.CreateDetailView(_ObjectSpace, "ListViewCustomization_DetailView", True, _ListViewCustomization)
    End Sub

    Private Sub aManageListViewModel_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aManageListViewModel.Execute
        Dim _ListViewCustomization As ListViewCustomization = TryCast(e.PopupWindow.View.SelectedObjects(0), ListViewCustomization)
        ' Saving the model first makes the exported XML include the grid layout as it is now on
        ' screen.
        View.SaveModel()
        Dim _Application As ModelApplicationBase = TryCast(Application.Model, ModelApplicationBase)
        Dim _Writer As New ModelXmlWriter()
        Dim _Aspect As String = _Application.GetAspect(0)
        ' Writes the model for aspect index 0 into one XML string.
        Dim _s As String = _Writer.WriteToString(_Application, 0)
        ' LTrim(RTrim(0)) turns 0 into "0", so for view "Order_ListView" the export goes to
        ' <temp>\Order_ListView0.xml.
        Dim _f As String = IO.Path.GetTempPath & View.Id & LTrim(RTrim(0)) & ".xml"
        Dim st As Stream = New FileStream(_f, FileMode.Create)
        ' FileMode.Create overwrites any earlier export. Closing the writer flushes it before the
        ' file is loaded again below.
        Dim sw As New StreamWriter(st, Encoding.UTF8)

        sw.Write(_s)
        sw.Close()

        Select Case _ListViewCustomization.eEditMode
            Case eEditMode.eCentralXML
                If IO.File.Exists(_f) Then
                    Dim _xmlFileset As New Xml.XmlDocument
                    _xmlFileset.Load(_f)
                    ' XPath picks the ListView element whose Id attribute equals the current view
                    ' id. If the export has none, nothing is written.
                    Dim _xmlNodeset As Xml.XmlNode = _xmlFileset.SelectSingleNode("/Application/Views/ListView[@Id='" & View.Id & "']")
                    If _xmlNodeset Is Nothing Then Exit Sub

                    Dim _xmlFile As New Xml.XmlDocument
                    _xmlFile.Load(_ListViewCustomization.XMLFileName)
                    Dim _xmlNode As Xml.XmlNode = _xmlFile.SelectSingleNode("/Application/Views/ListView[@Id='" & View.Id & "']")
                    Dim _xmlParentNode As Xml.XmlNode = Nothing
                    ' The old node is removed and its parent is kept, so the new copy is added at
                    ' the end of the same parent. The result is a replacement, though not in the
                    ' old position.
                    If _xmlNode IsNot Nothing Then
                        _xmlParentNode = _xmlNode.ParentNode
                        _xmlNode.ParentNode.RemoveChild(_xmlNode)
                        _xmlFile.Save(_ListViewCustomization.XMLFileName)
                    Else
                        _xmlParentNode = _xmlFile.SelectSingleNode("/Application/Views")
                    End If
                    ' A deep ImportNode is needed because a node from one XmlDocument can't be
                    ' added to another.
                    Dim _xmlImportNode As Xml.XmlNode = _xmlFile.ImportNode(_xmlNodeset, True)
                    _xmlParentNode.AppendChild(_xmlImportNode)
                    _xmlFile.Save(_ListViewCustomization.XMLFileName)
                End If
            Case eEditMode.eUserXML
                ' User mode opens its own XPO session on the database named in the customization,
                ' separate from the application's object space.
                Dim _session As New Session()
                Try
                _session.ConnectionString = GetConnectionString(_ListViewCustomization)
                _session.Connect()
                If _session.IsConnected Then
                    ' The Finally block rolls back whenever the commit isn't reached, including
                    ' the early Exit Sub cases.
                    _session.BeginTransaction()
                    ' Finds the XmlUser for the chosen User, then the XmlStore that belongs to
                    ' that XmlUser. Without them a message says so and nothing is written.
                    Dim _XmlUser As XmlUser = _session.FindObject(Of XmlUser)(CriteriaOperator.Parse("User=?", _session.GetObjectByKey(Of User)(_ListViewCustomization.User.Oid)))
                    Dim _XmlStore As XmlStore = If(_XmlUser Is Nothing, Nothing, _session.FindObject(Of XmlStore)(CriteriaOperator.Parse("User=?", _session.GetObjectByKey(Of XmlUser)(_XmlUser.Oid))))
                    If _XmlStore Is Nothing Then
                        MsgBox("A kiválasztott felhasználónak nincs tárolt beállítása!")
                        Exit Sub
                    End If

                    ' The stored XML goes to <temp>\<ViewId>.xml, without the "0" suffix, so it
                    ' doesn't overwrite the export it is merged with.
                    Dim fs As System.IO.FileStream = System.IO.File.Create(IO.Path.GetTempPath & View.Id & ".xml")
                    Dim info As Byte() = New UTF8Encoding(True).GetBytes(_XmlStore.XmlData)
                    fs.Write(info, 0, info.Length)
                    fs.Close()

                    Dim _xmlFile As New Xml.XmlDocument
                    _xmlFile.Load(IO.Path.GetTempPath & View.Id & ".xml")
                    Dim _xmlNode As Xml.XmlNode = _xmlFile.SelectSingleNode("/Application/Views/ListView[@Id='" & View.Id & "']")
                    Dim _xmlParentNode As Xml.XmlNode = Nothing
                    If _xmlNode IsNot Nothing Then
                        _xmlParentNode = _xmlNode.ParentNode
                        _xmlNode.ParentNode.RemoveChild(_xmlNode)
                        _xmlFile.Save(IO.Path.GetTempPath & View.Id & ".xml")
                    Else
                        _xmlParentNode = _xmlFile.SelectSingleNode("/Application/Views")
                        ' A stored model without a Views element gets one under the root, so the
                        ' import has a parent.
                        If _xmlParentNode Is Nothing Then
                            _xmlParentNode = _xmlFile.DocumentElement.AppendChild(_xmlFile.CreateElement("Views"))
                        End If
                    End If

                    Dim _xmlFileset As New Xml.XmlDocument
                    _xmlFileset.Load(_f)
                    Dim _xmlNodeset As Xml.XmlNode = _xmlFileset.SelectSingleNode("/Application/Views/ListView[@Id='" & View.Id & "']")
                    If _xmlNodeset Is Nothing Then Exit Sub

                    Dim _xmlImportNode As Xml.XmlNode = _xmlFile.ImportNode(_xmlNodeset, True)
                    _xmlParentNode.AppendChild(_xmlImportNode)
                    _xmlFile.Save(IO.Path.GetTempPath & View.Id & ".xml")

                    ' The whole merged document goes back into XmlStore.XmlData and is saved
                    ' inside the transaction.
                    _XmlStore.XmlData = _xmlFile.InnerXml
                    _XmlStore.Save()
                    _session.CommitTransaction()
                End If
                Finally
                    ' Cleanup runs even after an exception: any open transaction is rolled back,
                    ' then the session is closed and disposed.
                    If _session.InTransaction Then _session.RollbackTransaction()
                    _session.Disconnect()
                    _session.Dispose()
                End Try
        End Select
    End Sub

#End Region

#Region "aListViewModelManager_FileBrowser"

    Private Sub aListViewModelManager_FileBrowser_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aListViewModelManager_FileBrowser.Execute
        ' Works only when the selected object is a ListViewCustomization. If the dialog is
        ' cancelled, XMLFileName keeps its value.
        Dim _ListViewCustomization As ListViewCustomization = TryCast(View.SelectedObjects(0), ListViewCustomization)
        If _ListViewCustomization IsNot Nothing Then
            Dim _FileDialog As New System.Windows.Forms.OpenFileDialog()
            _FileDialog.Filter = "XAFML file (.xafml)|*.xafml|All Files (*.*)|*.*"
            Dim _DialogResult As System.Windows.Forms.DialogResult = _FileDialog.ShowDialog()
            If _DialogResult = System.Windows.Forms.DialogResult.OK Then
                _ListViewCustomization.XMLFileName = _FileDialog.FileName
            End If
        End If
    End Sub

#Region "Nézet 2-es ellenőrzése"

    ''' <summary>
    ''' In central mode, accept is cancelled when no file is named or the file is missing, so
    ''' Execute has a file to load. In user mode, accept is cancelled when no user is chosen.
    ''' </summary>
    Private Sub ListViewCustomization_DetailView_AcceptAction_Executing(sender As Object, e As CancelEventArgs)
        Dim _ListViewCustomization As ListViewCustomization = TryCast(View.SelectedObjects(0), ListViewCustomization)
        ' The checks run in order, so a missing file name is reported before a missing file.
        ' File.Exists gives False for an empty name.
        If String.IsNullOrEmpty(_ListViewCustomization.XMLFileName) And _ListViewCustomization.eEditMode = eEditMode.eCentralXML Then
            e.Cancel = True
            MsgBox("Nincs kiválasztva Model XML file!")
        ElseIf Not IO.File.Exists(_ListViewCustomization.XMLFileName) And _ListViewCustomization.eEditMode = eEditMode.eCentralXML Then
            e.Cancel = True
            MsgBox("A kiválasztott Model XML file nem létezik!")
        ElseIf _ListViewCustomization.User Is Nothing And _ListViewCustomization.eEditMode = eEditMode.eUserXML Then
            e.Cancel = True
            MsgBox("Nincs kiválasztva felhasználó!")
        End If
    End Sub

#End Region

#End Region

#Region "connectionString"

    ''' <summary>
    ''' The provider is chosen by SQLType. Any other value returns an empty string.
    ''' </summary>
    Private Function GetConnectionString(_ListViewCustomization As ListViewCustomization)
        Dim Result As String = ""
        Select Case _ListViewCustomization.SQLType
            Case eSQLType.MSSQL
                Result = MSSqlConnectionProvider.GetConnectionString(_ListViewCustomization.SQLServer, _ListViewCustomization.SQLUser, _ListViewCustomization.SQLPassword, _ListViewCustomization.SQLDatabase)
            Case eSQLType.MySql
                Result = MySqlConnectionProvider.GetConnectionString(_ListViewCustomization.SQLServer, _ListViewCustomization.SQLUser, _ListViewCustomization.SQLPassword, _ListViewCustomization.SQLDatabase)
            Case eSQLType.PostgreSql
                Result = PostgreSqlConnectionProvider.GetConnectionString(_ListViewCustomization.SQLServer, _ListViewCustomization.SQLUser, _ListViewCustomization.SQLPassword, _ListViewCustomization.SQLDatabase)
        End Select
        Return Result
    End Function

#End Region

End Class
