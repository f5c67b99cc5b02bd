' Lets a user place document-variable fields and saved text into the rich-text body of a contract
' template while its detail view is open. On activation the controller subscribes to the
' ControlCreated event of the DocumentBody item, and that handler stores the inner RichEditControl
' in a field that every insert action writes through. The two field actions read a property path
' chosen on the selected template, add a DOCVARIABLE field at the caret and then clear the chosen
' path. A third action inserts the text the current user saved in an RTFCopy record. All three
' actions rely on the control having been created before they run.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Spreadsheet.Forms
Imports DevExpress.XtraSpreadsheet.Forms
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.ExpressApp.Security
Imports DevExpress.XtraRichEdit
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraRichEdit.API.Native

Public Class ContractTemplate_VC

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Register controller actions
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        If View.Id = "ContractTemplate_DetailView" Then
            'Ki kell választanom a DocumentBody képernyő elemet!!!
            Dim RTFDocumentsHandlerObj As RTFDocumentsHandler = TryCast(View.SelectedObjects(0), RTFDocumentsHandler)
            Dim dv As DevExpress.ExpressApp.DetailView = TryCast(View, DetailView)
            Dim RichEditContolViewItem As DevExpress.ExpressApp.Editors.ViewItem
            ' FindItem returns Nothing when the layout has no DocumentBody item; the subscription
            ' is then skipped and _RichEditControl stays unset.
            RichEditContolViewItem = dv.FindItem("DocumentBody")
            If RichEditContolViewItem IsNot Nothing Then
                ' The editor control may not exist yet at activation, so its reference is captured
                ' in ControlCreated rather than here.
                AddHandler RichEditContolViewItem.ControlCreated, AddressOf RichEditContolViewItem_ControlCreated
            End If
        End If
    End Sub
    Private Sub aContractTemplate_InsertDocVariable_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aContractTemplate_InsertDocVariable.Execute

        Try
            ' Only the first selected object is used, which in this detail view is the template
            ' being edited.
            Dim ContractTemplateObj As ContractTemplate = TryCast(View.SelectedObjects(0), ContractTemplate)

            If ContractTemplateObj Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            ' An empty path means no property was picked; the exception is caught below and shown
            ' as an error box instead of inserting an empty field.
            If String.IsNullOrEmpty(ContractTemplateObj.ContractsProperties) Then
                Throw New Exception("*Nem lett kiválasztva a kapcsolódó objektum!")
            Else
                'Ha van érték akkor
                _RichEditControl.Document.Fields.Add(_RichEditControl.Document.CaretPosition, "DOCVARIABLE Contracts." & ContractTemplateObj.ContractsProperties)

                ' With the path cleared, a second click without a new choice fails the empty check
                ' above, so the same field is not added twice; for example a path of Partner.Name
                ' gives the field code DOCVARIABLE Contracts.Partner.Name.
                ContractTemplateObj.ContractsProperties = ""
            End If

        Catch ex As Exception
            ' Every failure, including the two validation errors above, ends the action with a
            ' critical message box and is not rethrown.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub

    ''' <summary>
    ''' Set only by RichEditContolViewItem_ControlCreated and used by all three action handlers to
    ''' reach Document and its caret.
    ''' </summary>
    Private _RichEditControl As RichEditControl

    Private Sub RichEditContolViewItem_ControlCreated(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ControlObject As Object = (TryCast(sender, DevExpress.ExpressApp.Editors.ViewItem)).Control
        Dim RichEditUserControlObj As RichEditUserControl = TryCast(ControlObject, RichEditUserControl)
        ' The item's control is expected to be a RichEditUserControl, whose inner RichEditControl
        ' is the one exposing Document.
        _RichEditControl = (TryCast(ControlObject, RichEditUserControl)).RichEditControl
    End Sub

    ''' <summary>
    ''' Follows the same flow as the Contracts action, but builds the field from
    ''' APCSheetByProductsProperties under the APCSheetByProducts prefix and clears that property
    ''' afterwards.
    ''' </summary>
    Private Sub aContractTemplate_InsertAPCSheetDocVariable_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aContractTemplate_InsertAPCSheetDocVariable.Execute
        Try
            Dim ContractTemplateObj As ContractTemplate = TryCast(View.SelectedObjects(0), ContractTemplate)

            If ContractTemplateObj Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            If String.IsNullOrEmpty(ContractTemplateObj.APCSheetByProductsProperties) Then
                Throw New Exception("*Nem lett kiválasztva a kapcsolódó objektum!")
            Else
                'Ha van érték akkor
                _RichEditControl.Document.Fields.Add(_RichEditControl.Document.CaretPosition, "DOCVARIABLE APCSheetByProducts." & ContractTemplateObj.APCSheetByProductsProperties)
                ContractTemplateObj.APCSheetByProductsProperties = ""
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub

    Private Sub aInsertRTFText_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aInsertRTFText.Execute
        ' The lookup runs in a separate object space that the Using block disposes when the action
        ' ends.
        Using dbObjectSpaceLocal As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim dbObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        ' The current security user is re-fetched by key inside the local object space so it can
        ' serve as a criteria parameter there.
        Dim lSecUser As User = dbObjectSpaceLocal.GetObjectByKey(Of User)(dbObjectSpaceLocal.GetKeyValue(SecuritySystem.CurrentUser))
        ' FindObject returns one RTFCopy whose UserCreated is this user, or Nothing when none
        ' exists.
        Dim RTFCopyAdd As RTFCopy = dbObjectSpaceLocal.FindObject(Of RTFCopy)(CriteriaOperator.Parse("UserCreated=?", lSecUser))
        Dim ContractTemplateObj As ContractTemplate = TryCast(View.SelectedObjects(0), ContractTemplate)

        Dim pos = _RichEditControl.Document.CaretPosition

        If RTFCopyAdd IsNot Nothing Then
            ' The stored string is inserted through InsertHtmlText, so it is read as HTML markup
            ' at the caret; a user with no saved copy gets no change.
            _RichEditControl.Document.InsertHtmlText(pos, RTFCopyAdd.RTFString)
        End If

        End Using
    End Sub


End Class
