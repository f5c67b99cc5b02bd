' Adds the CRM lead actions: writing a new e-mail to the current lead, opening the e-mail linked
' to an activity, and picking a business directory document to open as RTF. The document picker
' works in two steps: CustomizePopupWindowParams builds the list from the master opportunity's
' directory tree, then Execute turns the chosen file into a popup object. GetFile writes the file
' to the temp folder and DeleteTempFile removes it, and both must build the path the same way.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Validation
Imports DevExpress.XtraEditors
Imports DevExpress.XtraScheduler
Imports DevExpress.Persistent.Base
Imports DevExpress.XtraGrid
Imports DevExpress.XtraScheduler.Localization
Imports DevExpress.ExpressApp.PivotGrid
Imports DevExpress.ExpressApp.Win
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraRichEdit
Imports System.IO

Public Class CRM_LeadsVC
    Inherits ViewController

    Public Sub New()
        InitializeComponent()
        ' Registers the actions held in the components container with this controller, which is
        ' needed for the Handles clauses below to run.
        RegisterActions(components)
    End Sub

    'Levélküldés az ügyfél részére az oportunityk közül
    Private Sub aCRM_Leads_CreateMail_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCRM_Leads_CreateMail.Execute
        Try
            Dim _Contact As CRM_Leads = TryCast(e.CurrentObject, CRM_Leads)
            Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)


            ' In VB, comparing Nothing with "" gives True, so a missing address also lands here.
            If _Contact.EMail = "" Then
                Throw New UserFriendlyException("Nincs beállítva e-mail cím!")
            End If
            ' The mail is created in the view's own object space and shown in a detail view on
            ' that same space, so it is saved together with the lead's changes.
            Dim _OutlookEMail As OutlookEMail = _objectSpace.CreateObject(Of OutlookEMail)()
            _OutlookEMail.CRM_Leads = _Contact
            _OutlookEMail.Recipients = _Contact.EMail
            _OutlookEMail.Subject = _Contact.LeadSource
            _OutlookEMail.eCRMEstate_Leads = eCRMEstate_Leads.eCRM
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_objectSpace, "OutlookEMail_DetailView", False, _OutlookEMail)
            View.Refresh()
        Catch ex As Exception
            ' Every failure in this action, including the empty address case, is shown as a
            ' message box and not passed on.
            Dim _MsgBox = MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try


    End Sub

    'Bejövő vagy Kimenő létezzen az e-mail
    Private Sub aCRM_Leads_ReadMail_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCRM_Leads_ReadMail.Execute
        Dim _Schedule As CRM_Leads_Activity = TryCast(e.SelectedObjects(0), CRM_Leads_Activity)
        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        If _Schedule IsNot Nothing Then
            ' As in the mail action, a Nothing Email_Oid also counts as empty here.
            If _Schedule.Email_Oid = "" Then Throw New UserFriendlyException("Nincs kapcsolódó e-mail üzenet!")
            ' Both the outgoing and the incoming mail tables are searched with the same Oid, and
            ' the outgoing one is preferred when found.
            Dim _OutlookEMail As OutlookEMail = _objectSpace.FindObject(Of OutlookEMail)(CriteriaOperator.Parse("Oid=?", _Schedule.Email_Oid))
            Dim _OutlookEMailIn As OutlookEMailIn = _objectSpace.FindObject(Of OutlookEMailIn)(CriteriaOperator.Parse("Oid=?", _Schedule.Email_Oid))
            If Not _OutlookEMail Is Nothing Then
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(_objectSpace, "OutlookEMail_DetailView", False, _OutlookEMail)
            Else
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(_objectSpace, "OutlookEMailIn_DetailView", False, _OutlookEMailIn)
            End If
            View.Refresh()
        End If
    End Sub

    Private Sub aCRM_LeadsDocumentation_OpenBusinessDirectory_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCRM_LeadsDocumentation_OpenBusinessDirectory.CustomizePopupWindowParams
        Try
            ' A separate object space is used so the popup list does not share objects with the
            ' current view.
            Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)

            ' The view must be a nested ListView whose master object is a CRM_Opportunities.
            Dim _CRM_Opportunities As CRM_Opportunities = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, CRM_Opportunities)
            Dim _tmpArrayList As New ArrayList
            Dim _BusinessDirectory As BusinessDirectory
            Dim _cs As New CollectionSource(_objectSpace, GetType(BusinessDirectory))
            ' A root with children is added with all its descendants, and a root folder with no
            ' children is added alone; any other root adds nothing.
            If _CRM_Opportunities.MasterBusinessDirectory IsNot Nothing Then
                If _CRM_Opportunities.MasterBusinessDirectory.Children.Count > 0 Then
                    _tmpArrayList.Add(_CRM_Opportunities.MasterBusinessDirectory)
                    'Rekurzív hozzáfűzés
                    RecursiveBusinessDirectory(_tmpArrayList, _CRM_Opportunities.MasterBusinessDirectory.NestedBusinessDirectory)
                ElseIf _CRM_Opportunities.MasterBusinessDirectory.IsFolder Then
                    _tmpArrayList.Add(_CRM_Opportunities.MasterBusinessDirectory)
                End If
            End If

            'Elemek feldolgozása
            Dim CriteriaString As String = "Oid in("
            ' Builds a text like "Oid in('a','b')" with one quoted Oid per collected entry.
            For Each _BusinessDirectory In _tmpArrayList
                CriteriaString = CriteriaString + "'" + _BusinessDirectory.Oid.ToString + "',"
            Next
            ' Drops the trailing comma. With an empty list it drops the "(" instead, so the text
            ' ends as "Oid in)", only 7 characters long.
            CriteriaString = CriteriaString.Remove(CriteriaString.Length - 1, 1)
            CriteriaString = CriteriaString + ")"
            _cs.BeginUpdateCriteria()
            _cs.Criteria.Clear()
            ' Any non-empty list yields more than 8 characters (one entry is "Oid in('x')"). The
            ' 7-character empty case takes the "1=2" branch so the popup shows no rows.
            If CriteriaString.Length > 8 Then 'Ha tartalmaz adatot
                _cs.Criteria.Add("1", CriteriaOperator.Parse(CriteriaString))
            Else 'Ha nem tartalmaz adatot
                _cs.Criteria.Add("1", CriteriaOperator.Parse("1=2"))
            End If
            _cs.EndUpdateCriteria()
            e.View = Application.CreateListView("BusinessDirectory_ListView", _cs, False)
        Catch ex As Exception
            Dim _MsgBox = MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub aCRM_LeadsDocumentation_OpenBusinessDirectory_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aCRM_LeadsDocumentation_OpenBusinessDirectory.Execute
        ' Only the first selected popup row is used.
        Dim _BusinessDirectory As BusinessDirectory = TryCast(e.PopupWindow.View.SelectedObjects(0), BusinessDirectory)
        ' Choosing a folder does nothing, since only files can be opened.
        If Not _BusinessDirectory.IsFolder Then
            Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

            ' The RichEditControl loads the temp file and gives back its content as RTF text.
            Dim rtc = New RichEditControl()
            rtc.LoadDocument(GetFile(_BusinessDirectory.FileData))
            Dim _NewObject As OpenRTFDocument_PopUp = New OpenRTFDocument_PopUp(objectSpace.Session)

            ' The picked entry and the master opportunity come from other object spaces, so
            ' GetObject fetches their copies in the new space before they are assigned.
            _NewObject.BusinessDirectory = objectSpace.GetObject(Of BusinessDirectory)(_BusinessDirectory)
            _NewObject.RTFText = rtc.RtfText
            rtc.Dispose()
            _NewObject.CRM_Opportunities = objectSpace.GetObject(Of CRM_Opportunities)(TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, CRM_Opportunities))
            'Delete temp file
            DeleteTempFile(_BusinessDirectory.FileData)


            Dim _showViewParameters As New ShowViewParameters
            Dim _svs As New ShowViewSource(Frame, Nothing)
            ' The detail view is created as a root view and shown in its own separate window.
            _showViewParameters.CreatedView = Application.CreateDetailView(objectSpace, "OpenRTFDocument_PopUp_DetailView", True, _NewObject)
            _showViewParameters.NewWindowTarget = NewWindowTarget.Separate
            _showViewParameters.TargetWindow = TargetWindow.NewWindow

            Application.ShowViewStrategy.ShowView(_showViewParameters, _svs)
        End If
    End Sub

    Private Sub RecursiveBusinessDirectory(_BusinessDirectoryList As ArrayList, _NestedBusinessDirectory As XPCollection(Of BusinessDirectory))
        ' Walks the tree depth-first, adding each node before its children, so every descendant
        ' ends up in the list. Both branches add the row; only nodes with children cause a
        ' recursive call.
        For Each _DocumentRow As BusinessDirectory In _NestedBusinessDirectory
            If _DocumentRow.Children.Count > 0 Then
                _BusinessDirectoryList.Add(_DocumentRow)
                'Rekurzív hozzáfűzés
                RecursiveBusinessDirectory(_BusinessDirectoryList, _DocumentRow.NestedBusinessDirectory)
            Else
                _BusinessDirectoryList.Add(_DocumentRow)
            End If
        Next
    End Sub

    Private Function GetFile(ByVal _DocumentFile As FileData) As String
        ' The path uses only the file's name, so two files with the same name share one temp path,
        ' and FileMode.Create overwrites an older copy.
        Dim filePath As String = Path.Combine(Path.GetTempPath(), Path.GetFileName(_DocumentFile.FileName))
        Dim stream As Stream = New FileStream(filePath, FileMode.Create)
        _DocumentFile.SaveToStream(stream)
        ' The stream is closed before the path is returned, so the data is written before
        ' LoadDocument reads it.
        stream.Close()
        Return filePath
    End Function

    Private Sub DeleteTempFile(ByVal _FileData As FileData)
        ' Rebuilds the same path as GetFile, so passing the same FileData finds the file GetFile
        ' wrote.
        Dim filePath As String = Path.Combine(Path.GetTempPath(), Path.GetFileName(_FileData.FileName))
        If File.Exists(filePath) Then
            File.Delete(filePath)
        End If
    End Sub
End Class
