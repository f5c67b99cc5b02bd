' Adjusts which built-in controllers are active on contract views and fills a contract's rich-text
' document from object data. OnActivated sets modification confirmation and turns off file
' attachment handling for contract list and lookup views; OnViewControlsCreated turns it back on
' for the plain list view. For the detail view, it hooks the DocumentBody item so that the editor
' control is stored once it is created. The insert and replace-value actions work on that stored
' editor. Replace-value reads each field code as a dotted property path, resolves it through
' FieldValue against the contract or its APC sheet, puts the text before the field and deletes
' every field. The grid handlers make the QTT and Units columns editable and allow deletion only
' for a single contract in a permitted state.
Imports System.Text
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Win.SystemModule
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports System.Linq
Imports DevExpress.ExpressApp.FileAttachments.Win
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.Services
Imports DevExpress.XtraRichEdit.Commands
Imports DevExpress.ExpressApp.Xpo
Imports System.Reflection


Partial Public Class ContractsVC
    Inherits ViewController

    ''' <summary>
    ''' Grid editor of the current list view. view_selectionchanged sets it, and
    ''' InitQTT_ProcessColumn needs it set before it runs.
    ''' </summary>
    Private _GridListEditor As GridListEditor
    ''' <summary>
    ''' Editor inside the DocumentBody item, stored by RichEditContolViewItem_ControlCreated. The
    ''' replace-value and insert actions read it, so the detail view's editor control must already
    ''' exist.
    ''' </summary>
    Private _RichEditControl As RichEditControl
    ''' <summary>
    ''' Contract shown in the detail view, taken in OnActivated. The action handlers declare locals
    ''' with the same name and read the selection themselves.
    ''' </summary>
    Private _Contracts As AlroNix.Module.Contracts
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub
    ''' <summary>
    ''' RegisterActions takes the components container, so it is called only after
    ''' InitializeComponent has run.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        CType(Me.Frame.GetController(Of WinModificationsController), WinModificationsController).ModificationsHandlingMode = DevExpress.ExpressApp.SystemModule.ModificationsHandlingMode.Confirmation
        ' With Like, * matches any tail. This covers Contracts_ListView, every view id starting
        ' with it, and the Contract…LookupListView ids. All toggles here use the empty key, so a
        ' later SetItemValue with that key replaces this one.
        If View.Id Like "Contracts_ListView*" Or View.Id Like "Contract*LookupListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.FileAttachments.Win.FileAttachmentListViewController).Active.SetItemValue("", False)
        End If
        ' The item's control may not exist yet at activation, so ControlCreated is subscribed and
        ' the handler stores the editor when the control appears.
        If View.Id = "Contracts_DetailView" Then
            _Contracts = TryCast(View.SelectedObjects(0), AlroNix.Module.Contracts)
            Dim mydetailview As DetailView = TryCast(View, DetailView)
            Dim item As ViewItem = mydetailview.FindItem("DocumentBody")

            If Not item Is Nothing Then
                AddHandler item.ControlCreated, AddressOf RichEditContolViewItem_ControlCreated

            End If

        End If
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Only the exact id matches here. For Contracts_ListView this overwrites the earlier
        ' deactivation under the same empty key, so attachments stay active; other views matched
        ' in OnActivated stay inactive.
        If View.Id = "Contracts_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.FileAttachments.Win.FileAttachmentListViewController).Active.SetItemValue("", True)
        End If

    End Sub
    ''' <summary>
    ''' Makes the QTT and Units grid columns editable and focusable and gives them the unbound types
    ''' Decimal and Object. Each column is found in the GridView under the same name as its
    ''' property.
    ''' </summary>
    Public Sub InitQTT_ProcessColumn()
        For i As Integer = 0 To _GridListEditor.Columns.Count - 1

            Dim item As ColumnWrapper = _GridListEditor.Columns(i)
            If item.PropertyName = "QTT" Then

                Dim col As DevExpress.XtraGrid.Columns.GridColumn = _GridListEditor.GridView.Columns("QTT")
                col.OptionsColumn.AllowEdit = True
                col.OptionsColumn.AllowFocus = True
                col.OptionsColumn.ReadOnly = False
                col.UnboundType = DevExpress.Data.UnboundColumnType.Decimal

            End If
            If item.PropertyName = "Units" Then

                Dim col As DevExpress.XtraGrid.Columns.GridColumn = _GridListEditor.GridView.Columns("Units")
                col.OptionsColumn.AllowEdit = True
                col.OptionsColumn.AllowFocus = True
                col.OptionsColumn.ReadOnly = False
                col.UnboundType = DevExpress.Data.UnboundColumnType.Object

            End If
        Next

    End Sub
    ''' <summary>
    ''' Reads the editor again from the current view and reapplies the column settings only when it
    ''' is a GridListEditor. The view must be a ListView, since lstView is used without a check.
    ''' </summary>
    Public Sub view_selectionchanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim lstView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
        _GridListEditor = TryCast(lstView.Editor, GridListEditor)
        If Not _GridListEditor Is Nothing Then
            InitQTT_ProcessColumn()

        End If
    End Sub
    Public Sub _gridView_SelectionChanged(ByVal sender As Object, ByVal e As DevExpress.Data.SelectionChangedEventArgs)

        Dim grid As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        ' Deletion is disabled here for zero or several selected objects, or for one contract
        ' in the Code or FirstStatement state, and enabled again for any other single contract.
        If View.SelectedObjects.Count = 1 Then
            Dim cont As Contracts = TryCast(View.SelectedObjects(0), Contracts)
            If Not cont Is Nothing Then
                If cont.State = State.Code Or cont.State = State.FirstStatement Then
                    ' Every toggle of this controller uses the empty key, so each selection change
                    ' replaces the previous decision.
                    Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
                Else
                    Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
                End If

            End If
        Else
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
        End If


    End Sub
    ''' <summary>
    ''' Copies the template's DocumentBody onto the selected contract. With no contract or no
    ''' template, nothing changes.
    ''' </summary>
    Private Sub aContractsRTFRestoreTemplate_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aContractsRTFRestoreTemplate.Execute
        Dim xos As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim _Contracts As Contracts = TryCast(View.SelectedObjects(0), Contracts)
        If Not _Contracts Is Nothing Then
            If Not _Contracts.ContractTemplate Is Nothing Then

                _Contracts.DocumentBody = _Contracts.ContractTemplate.DocumentBody

            End If
        End If

    End Sub
    ''' <summary>
    ''' Works in three passes matched by position: collect the field code texts, resolve each one to
    ''' a string, then insert the strings and delete the fields.
    ''' </summary>
    Private Sub aContractsRTFReplaceValue_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aContractsRTFReplaceValue.Execute
        Dim xos As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim _Contracts As Contracts = TryCast(View.SelectedObjects(0), Contracts)

        Dim _APCSheetByProducts As APCSheetByProducts = Nothing
        ' The APC sheet is looked up only for templates marked IsAPCSheet, as the one whose
        ' Contracts reference is this contract. Otherwise it stays Nothing, and APC paths resolve
        ' to the placeholder.
        If Not _Contracts.ContractTemplate Is Nothing AndAlso _Contracts.ContractTemplate.IsAPCSheet Then
            _APCSheetByProducts = xos.FindObject(Of APCSheetByProducts)(CriteriaOperator.Parse("Contracts=?", _Contracts))
        End If


        Dim fields As FieldCollection = _RichEditControl.Document.Fields

        Dim _Filed_Objass As System.Collections.ArrayList = New System.Collections.ArrayList
        _Filed_Objass.AddRange(_Contracts.GetType.GetProperties)
        Dim _FiledLocation As System.Collections.ArrayList = New System.Collections.ArrayList


        ' With ShowCodes on, the code range holds the path text. Removing "DOCVARIABLE " turns
        ' DOCVARIABLE Contracts.Partner.Name into Contracts.Partner.Name; codes containing
        ' FORMTEXT are kept whole.
        For Each field As DevExpress.XtraRichEdit.API.Native.Field In fields
            field.ShowCodes = True

            Dim fieldCode As String = _RichEditControl.Document.GetText(field.CodeRange)
            If fieldCode.Contains("FORMTEXT") = False Then
                _FiledLocation.Add(fieldCode.Replace("DOCVARIABLE ", ""))
            Else
                _FiledLocation.Add(fieldCode)
            End If
        Next

        Dim _FieldValue As System.Collections.ArrayList = New System.Collections.ArrayList()

        For Each _Filed_LocationV As String In _FiledLocation
            ' Splitting drops empty parts, so Contracts..Partner gives {Contracts, Partner}. The
            ' first part picks the roots: APCSheetByProducts uses only the sheet, Contracts only
            ' the contract, and any other name both, which makes FieldValue start on the contract
            ' at part 0.
            Dim _Filed_Val() As String = _Filed_LocationV.Split(New Char() {"."c}, StringSplitOptions.RemoveEmptyEntries)
            If _Filed_Val.Length > 0 Then
                If _Filed_Val(0) = "APCSheetByProducts" Then
                    _FieldValue.Add(FieldValue(_Filed_Val, Nothing, _APCSheetByProducts))
                ElseIf _Filed_Val(0) = "Contracts" Then
                    _FieldValue.Add(FieldValue(_Filed_Val, _Contracts, Nothing))
                Else
                    _FieldValue.Add(FieldValue(_Filed_Val, _Contracts, _APCSheetByProducts))
                End If
            End If

        Next

        Dim idx As Int16 = 0
        ' The control and its document both enter update mode so the inserts and deletes are
        ' applied as one batch; EndUpdate then runs in the reverse order.
        _RichEditControl.BeginUpdate()
        Dim doc As DevExpress.XtraRichEdit.API.Native.Document = _RichEditControl.Document
        doc.BeginUpdate()
        'Insert '
        For Each _FiledLocationV As String In _FiledLocation


            ' The idx-th path, value and field belong together, and the value text goes in at the
            ' start of that field's range.
            Dim myfield As DevExpress.XtraRichEdit.API.Native.Field = fields(idx)
            myfield.ShowCodes = True

            Dim fieldCode As String = doc.GetText(myfield.CodeRange)
            Dim value As String = _FieldValue(idx).ToString
            Dim pos1 As DevExpress.XtraRichEdit.API.Native.DocumentPosition = myfield.Range.Start
            doc.InsertText(pos1, value)

            idx += 1
        Next
        'DELETE '
        For i As Int32 = doc.Fields.Count - 1 To 0 Step -1
            Dim myfield As DevExpress.XtraRichEdit.API.Native.Field = fields(i)
            doc.Delete(myfield.Range)
        Next

        doc.EndUpdate()
        _RichEditControl.EndUpdate()
    End Sub
    ''' <summary>
    ''' Resolves one split path to display text by reflection from the chosen root. It gives the
    ''' placeholder text when no root is passed or a segment cannot be read. If the loop never runs,
    ''' as for the single part Contracts with ic = 1, it returns an empty string.
    ''' </summary>
    Private Function FieldValue(ByVal _FiledLocation() As String, ByVal _Contracts As Contracts, ByVal _APCSheetByProducts As APCSheetByProducts) As String
        Dim rtn_value As String = ""
        Dim i As Int64
        Dim objtyp As Type = Nothing
        Dim objval As Object = Nothing
        Dim ic As Int64 = 0
        Try
            If _Contracts Is Nothing And _APCSheetByProducts Is Nothing Then
                rtn_value = "[Nincs beállítva]"
            ElseIf Not _Contracts Is Nothing And _APCSheetByProducts Is Nothing Then
                objtyp = _Contracts.GetType
                objval = _Contracts
                ic = If(_FiledLocation(0) = "Contracts", 1, 0)
            ElseIf _Contracts Is Nothing And Not _APCSheetByProducts Is Nothing Then
                objtyp = _APCSheetByProducts.GetType
                objval = _APCSheetByProducts
                ic = 1
            Else
                objtyp = _Contracts.GetType
                objval = _Contracts
                ic = 0
            End If

            If String.IsNullOrEmpty(rtn_value) Then
                ' With a single root, ic = 1 skips a first segment that only names the
                ' root. For example, {"Contracts","Partner","Name"} reads Partner, then Name.
                ' With both roots, the walk starts on Contracts at segment 0.
                For i = ic To _FiledLocation.Length - 1
                    ' Each part except the last moves the walk: the property value becomes the
                    ' current object, and its runtime type is used for the next lookup. A missing
                    ' property or a Nothing value sets the placeholder, and the loop still goes on
                    ' to the remaining parts.
                    If i < _FiledLocation.Length - 1 Then
                        Dim ptyI As PropertyInfo = objtyp.GetProperty(_FiledLocation(i))
                        If Not ptyI Is Nothing Then
                            objval = ptyI.GetValue(objval, Nothing)
                            If Not objval Is Nothing Then
                                objtyp = objval.GetType
                            Else
                                rtn_value = "[Nincs beállítva]"
                            End If
                        Else
                            rtn_value = "[Nincs beállítva]"
                        End If
                    Else

                        Dim ptyI As PropertyInfo = objtyp.GetProperty(_FiledLocation(i))
                        If Not ptyI Is Nothing Then
                            objval = ptyI.GetValue(objval, Nothing)
                            If Not objval Is Nothing Then

                                ' A list value gives each element's ToString followed by a space;
                                ' for example, two items A and B give "A B ".
                                If TypeOf objval Is System.Collections.IList Then
                                    For Each objval_x In CType(objval, System.Collections.IList)
                                        rtn_value &= objval_x.ToString & " "
                                    Next
                                Else
                                    rtn_value = objval.ToString
                                    'Formázás
                                    Dim imodelClas As DevExpress.ExpressApp.Model.IModelClass = CType(Application.Model.BOModel.GetNode(objtyp.FullName), DevExpress.ExpressApp.Model.IModelClass)

                                    ' Searches the model node of the value's owning type for a
                                    ' member named like the property. A non-blank DisplayFormat
                                    ' such as {0:N2} turns 1234.5 into 1,234.50 under an English
                                    ' culture. A failing format is ignored, and with no node the
                                    ' outer Catch keeps the ToString text.
                                    For Each v As DevExpress.ExpressApp.Model.IModelMember In imodelClas.OwnMembers
                                        If Not v Is Nothing Then
                                            If v.Name = ptyI.Name Then
                                                Try
                                                    If LTrim(RTrim(CType(v, DevExpress.ExpressApp.Model.IModelCommonMemberViewItem).DisplayFormat)) <> "" Then
                                                        rtn_value = String.Format(CType(v, DevExpress.ExpressApp.Model.IModelCommonMemberViewItem).DisplayFormat, objval)
                                                    End If
                                                Catch ex As Exception

                                                End Try

                                            End If

                                        End If
                                    Next
                                End If
                            Else
                                rtn_value = "[Nincs beállítva]"
                            End If
                        Else
                            rtn_value = "[Nincs beállítva]"
                        End If
                    End If
                Next

            End If

        Catch ex As Exception
            ' The placeholder is used only when nothing was set, so text resolved before the
            ' exception is kept.
            If rtn_value = "" Then rtn_value = "[Nincs beállítva]"
        End Try
        Return rtn_value

    End Function
    ''' <summary>
    ''' Walks the property path from the part after _TagArrayIndex. For example, {Contracts,
    ''' Partner, Name} with index 0 finds Partner, recurses with index 1, finds Name and adds its
    ''' value. A Nothing object adds the bracketed tag instead.
    ''' </summary>
    Public Sub RecursivePropertyInfo(ByVal _Property_In As Object, ByVal _ArrayList_Value_In As ArrayList, ByVal _TagArray_In() As String, ByVal _TagArrayIndex As Int16, ByVal _ValueIndex_In As Int16)

        If Not _Property_In Is Nothing Then
            Dim t As Type = _Property_In.GetType()

            Dim objInfos() As PropertyInfo = t.GetProperties

            For Each inf As PropertyInfo In objInfos
                Dim idx As Int16 = 0
                ' With two parts the searched name is always part 1; with more, it is the part
                ' after _TagArrayIndex.
                If _TagArray_In.Length = 2 Then
                    idx = 1
                Else
                    idx = _TagArrayIndex + 1
                End If
                If inf.Name = _TagArray_In(idx) Then

                    If _TagArray_In.Length - 1 = _TagArrayIndex + 1 Then
                        _ArrayList_Value_In.Add(inf.GetValue(_Property_In, Nothing))
                        Exit For
                    Else

                        RecursivePropertyInfo(inf.GetValue(_Property_In, Nothing), _ArrayList_Value_In, _TagArray_In, _TagArrayIndex + 1, _ValueIndex_In)
                        Exit For
                    End If

                End If

            Next
            ' The tag is added only while the list holds fewer than _ValueIndex_In entries, so a
            ' value or tag already added by the recursive call is not doubled.
            If _ArrayList_Value_In.Count < _ValueIndex_In Then
                _ArrayList_Value_In.Add(TagBuilder(_TagArray_In))
            End If
        Else
            _ArrayList_Value_In.Add(TagBuilder(_TagArray_In))

        End If

    End Sub
    ''' <summary>
    ''' Each part is appended with a dot, then the dot before ] is removed, so {Contracts, Partner}
    ''' gives [Contracts.Partner.] and then [Contracts.Partner]. An empty array yields ], because
    ''' the removed character is then the opening bracket.
    ''' </summary>
    Public Function TagBuilder(ByVal _TagArray_In() As String) As String
        Dim sb As StringBuilder = New StringBuilder()
        sb.Append("[")

        For Each s As String In _TagArray_In
            sb.Append(s & ".")
        Next

        sb.Append("]")
        Return sb.ToString().Remove(sb.ToString.Length - 2, 1)

    End Function


    ''' <summary>
    ''' Stores the RichEditControl inside the item's RichEditUserControl so the RTF actions can
    ''' reach the document.
    ''' </summary>
    Private Sub RichEditContolViewItem_ControlCreated(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim riched As Object = TryCast(sender, ViewItem).Control
        Dim wutilRE As RichEditUserControl = TryCast(riched, RichEditUserControl)
        _RichEditControl = TryCast(riched, RichEditUserControl).RichEditControl

    End Sub


    ''' <summary>
    ''' Inserts the current user's stored RTFCopy text as HTML at the caret. A separate object
    ''' space, disposed by Using, loads the user by key and finds an RTFCopy whose UserCreated is
    ''' that user; when none is found, the document is unchanged.
    ''' </summary>
    Private Sub aInsertRTFTextContracts_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aInsertRTFTextContracts.Execute
        Using _ObjectSpace2 As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _ObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim _CurrentUser As DevExpress.Persistent.BaseImpl.User = _ObjectSpace2.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(_ObjectSpace2.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
        Dim RTFCopy As AlroNix.Module.RTFCopy = _ObjectSpace2.FindObject(Of AlroNix.Module.RTFCopy)(CriteriaOperator.Parse("UserCreated=?", _CurrentUser))
        Dim _Contracts As AlroNix.Module.Contracts = TryCast(View.SelectedObjects(0), AlroNix.Module.Contracts)
        Dim pos As DocumentPosition = _RichEditControl.Document.CaretPosition


        If Not RTFCopy Is Nothing Then
            _RichEditControl.Document.InsertHtmlText(pos, RTFCopy.RTFString)
        End If
        End Using

    End Sub
End Class
