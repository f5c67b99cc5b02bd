' Builds RTF tables from DevExpress grid views and writes them into the DocumentBody RTF string of
' the current CRMEstate_Leads object. The main action picks a starting template, joins split tags,
' adds a shading colour to the colour table and fills the name tags. It then hands the GridView of
' each of four list items to RTFTableCreator, which gets a colour index from ColorTablereplacement
' and replaces that item's tag with the table. The caret action uses _RichEditControl, which only
' the ControlCreated handler attached in CRMEstate_Leads_DetailView sets, so that control must
' exist before the action runs. A third action resets DocumentBody to the group template and
' commits it.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraRichEdit
Imports System.Text

Public Class InsertGridToRTF_VC
    ''' <summary>
    ''' Rich edit control of the DocumentBody item. It stays Nothing until that item's control is
    ''' created in CRMEstate_Leads_DetailView, and the caret action needs it to be set.
    ''' </summary>
    Dim _RichEditControl As RichEditControl
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        ' Registers the actions built by InitializeComponent, whose Execute events are handled
        ' further down.
        Me.RegisterActions(components)
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Only this detail view gets the hook, so in any other view _RichEditControl is never set.
        If View.Id = "CRMEstate_Leads_DetailView" Then
            Dim _ViewItem As ViewItem = TryCast(View, DetailView).FindItem("DocumentBody")
            If _ViewItem IsNot Nothing Then
                ' Subscribing to ControlCreated captures the control whenever the item creates it,
                ' instead of reading Control at this moment.
                AddHandler _ViewItem.ControlCreated, AddressOf RichEditContolViewItem_ControlCreated
            End If
        End If
    End Sub
    ''' <summary>
    ''' Keeps the DocumentBody item's rich edit control for the insert-at-caret action.
    ''' </summary>
    Private Sub RichEditContolViewItem_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)
        ' The item's control is a RichEditUserControl, and the inner RichEditControl is the one
        ' whose Document receives InsertText.
        _RichEditControl = TryCast(TryCast(sender, ViewItem).Control, RichEditUserControl).RichEditControl
    End Sub
    ''' <summary>
    ''' Fills the lead's DocumentBody in a fixed order: starting template, tag joining, colour
    ''' table, name tags, then one table per grid tag. Every step rewrites DocumentBody as a whole
    ''' string.
    ''' </summary>
    Private Sub aInsertGridToRTF_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aInsertGridToRTF.Execute
        Dim _vDetailView As DevExpress.ExpressApp.DetailView = View
        Dim _CRMEstate_Leads As CRMEstate_Leads = TryCast(e.CurrentObject, CRMEstate_Leads)
        Dim _vXPObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        ' Finds the ImmovablesGroupsParameters whose ImmovablesGroups equals the group of the
        ' lead's price list header, or Nothing when none matches. The lead needs a price list
        ' header with a group for this line to run.
        Dim _vImmovablesGroupsParameters As ImmovablesGroupsParameters = _vXPObjectSpace.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups=?", _CRMEstate_Leads.ImmovablesPriceListHeader.ImmovablesGroups))

        ' An existing body is kept. Only a Nothing body gets a template, taken first from the
        ' group parameters and otherwise from the built-in text below.
        If _CRMEstate_Leads.DocumentBody Is Nothing Then
            If _vImmovablesGroupsParameters IsNot Nothing Then _CRMEstate_Leads.DocumentBody = _vImmovablesGroupsParameters.DocumentBody

            ' The built-in template holds a font table, a two-entry colour table and the tags
            ' imapartmentsim, imgaragesim, imofficesim and imcontainerim, each inside its own
            ' {\cf0 ...} group.
            If _CRMEstate_Leads.DocumentBody Is Nothing Then
                'Lekérdezett template ami 4 lapra van
                _CRMEstate_Leads.DocumentBody = "{\rtf1\deff0{\fonttbl{\f0 Times New Roman;}}{\colortbl\red0\green0\blue0 ;\red0\green0\blue255 ;}{\*\listoverridetable}{\stylesheet {\ql\cf0 Normal;}{\*\cs1\cf0 Default Paragraph Font;}{\*\cs2\sbasedon1\cf0 Line Number;}{\*\cs3\ul\cf1 Hyperlink;}}\sectd\pard\plain\ql\f1\par\pard\plain\ql\f1\par\pard\plain\ql\f1\par\pard\plain\ql{\f2\fs18\cf0 imapartmentsim}\f2\fs18\cf2\par\pard\plain\ql\f2\fs18\cf0\par\pard\plain\ql{\f2\fs18\cf0 imgaragesim}\f2\fs18\cf0\par\pard\plain\ql\f2\fs18\cf0\par\pard\plain\ql{\f2\fs18\cf0 imofficesim}\f2\fs18\cf0\par\pard\plain\ql\f2\fs18\cf0\par\pard\plain\ql{\f2\fs18\cf0 imcontainerim}\f2\fs18\cf0\par\pard\plain\ql\f1\par}"
            End If

        End If
        ' A tag can be stored as three runs, such as {\cf0 im}{\cf0 apartments}{\cf0 im}. These
        ' replaces join each one into the single-run form that RTFTableCreator searches for:
        ' apartments becomes imapartmentsim, garages imgaragesim, offices imofficesim and
        ' container imcontainerim.
        _CRMEstate_Leads.DocumentBody = _CRMEstate_Leads.DocumentBody.Replace("{\cf0 im}{\cf0 apartments}{\cf0 im}", "{\cf0 imapartmentsim}")
        _CRMEstate_Leads.DocumentBody = _CRMEstate_Leads.DocumentBody.Replace("{\cf0 im}{\cf0 garages}{\cf0 im}", "{\cf0 imgaragesim}")
        _CRMEstate_Leads.DocumentBody = _CRMEstate_Leads.DocumentBody.Replace("{\cf0 im}{\cf0 offices}{\cf0 im}", "{\cf0 imofficesim}")
        _CRMEstate_Leads.DocumentBody = _CRMEstate_Leads.DocumentBody.Replace("{\cf0 im}{\cf0 container}{\cf0 im}", "{\cf0 imcontainerim}")

        Dim _indexcolor As Integer = 0
        '\red240\green240\blue240 ;
        Dim _colortablevariable As String
        Dim _ColorTableData As String
        ' InStr is 1-based, so removing InStr + length - 1 characters drops everything up to and
        ' including the 10 characters of {\colortbl. For example, a match at position 60 removes
        ' 69 characters. The next line cuts at the first } that follows, leaving only the entries,
        ' e.g. \red0\green0\blue0 ;\red0\green0\blue255 ; for the built-in template.
        _ColorTableData = _CRMEstate_Leads.DocumentBody.Remove(0, InStr(_CRMEstate_Leads.DocumentBody, "{\colortbl") + "{\colortbl".Length - 1)
        _ColorTableData = _ColorTableData.Remove(InStr(_ColorTableData, "}") - 1)
        Dim listofcolor() As String
        ' Splitting on ; gives one element per entry plus the text after the last ;, which is
        ' empty when the table ends in ;. The template yields three elements, the third one empty.
        listofcolor = _ColorTableData.Split(";")
        Dim _sb_Rtftable As New StringBuilder()
        _sb_Rtftable.Append("{\colortbl")
        ' Copies every element except that trailing one, each with its ; restored, so the new
        ' entry lands right after the existing ones. For the template it becomes index 2.
        For _color As Integer = 0 To listofcolor.Length - 2
            _sb_Rtftable.Append(listofcolor(_color) + ";")
        Next
        ' The shading colour is appended on every run. RTFTableCreator looks up its index in the
        ' colour table, so the number of entries already there does not matter.
        _sb_Rtftable.Append("\red240\green240\blue240 ;}")
        ' The original table text is rebuilt from the extracted entries so the whole
        ' {\colortbl...} group can be found and swapped for the extended one. Replace changes
        ' every identical occurrence.
        _colortablevariable = "{\colortbl" + _ColorTableData + "}"
        _CRMEstate_Leads.DocumentBody = _CRMEstate_Leads.DocumentBody.Replace(_colortablevariable, _sb_Rtftable.ToString)


        'Replace
        _CRMEstate_Leads.DocumentBody = _CRMEstate_Leads.DocumentBody.Replace("improjectim", _CRMEstate_Leads.ImmovablesPriceListHeader.ImmovablesGroups.ShortName)
        ' Together with the improjectim replace above, puts the lead's last and first names into
        ' their tags. Every occurrence is replaced, and a missing tag leaves the text unchanged.
        _CRMEstate_Leads.DocumentBody = _CRMEstate_Leads.DocumentBody.Replace("imlastnameim", _CRMEstate_Leads.LastName)
        _CRMEstate_Leads.DocumentBody = _CRMEstate_Leads.DocumentBody.Replace("imfirstnameim", _CRMEstate_Leads.FirstName)

        'Apartmans
        Dim _ListPropertyEditor As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("Selected_Apartments"), ListPropertyEditor)
        ' The grid is reached through the list property editor, its ListView, the GridListEditor
        ' and then the GridView. When the ListView has not been created, the tag stays in the text
        ' untouched. The same chain repeats below for offices, garages and container, each with
        ' its own tag.
        If _ListPropertyEditor.ListView IsNot Nothing Then
            Dim _vGridListEditor As GridListEditor = TryCast(_ListPropertyEditor.ListView.Editor, GridListEditor)
            Dim _vGridView As DevExpress.XtraGrid.Views.Grid.GridView = _vGridListEditor.GridView
            If _vGridView IsNot Nothing Then
                ' Passing "240,240,240" makes RTFTableCreator look that colour up in the colour
                ' table, where the entry added above holds it.
                _CRMEstate_Leads.DocumentBody = RTFTableCreator(_vGridView, "imapartmentsim", _CRMEstate_Leads.DocumentBody, "8", "Tahoma", "240,240,240")
            End If
        End If

        'offices
        Dim _ListPropertyEditor_Offices As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("Selected_Offices"), ListPropertyEditor)
        If _ListPropertyEditor_Offices.ListView IsNot Nothing Then
            Dim _vGridListEditor As GridListEditor = TryCast(_ListPropertyEditor_Offices.ListView.Editor, GridListEditor)
            Dim _vGridView As DevExpress.XtraGrid.Views.Grid.GridView = _vGridListEditor.GridView
            If _vGridView IsNot Nothing Then
                _CRMEstate_Leads.DocumentBody = RTFTableCreator(_vGridView, "imofficesim", _CRMEstate_Leads.DocumentBody, "8", "Tahoma", "240,240,240")
            End If
        End If

        'Garages
        Dim _ListPropertyEditor_Garages As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("Selected_Garages"), ListPropertyEditor)
        If _ListPropertyEditor_Garages.ListView IsNot Nothing Then
            Dim _vGridListEditor As GridListEditor = TryCast(_ListPropertyEditor_Garages.ListView.Editor, GridListEditor)
            Dim _vGridView As DevExpress.XtraGrid.Views.Grid.GridView = _vGridListEditor.GridView
            If _vGridView IsNot Nothing Then
                _CRMEstate_Leads.DocumentBody = RTFTableCreator(_vGridView, "imgaragesim", _CRMEstate_Leads.DocumentBody, "8", "Tahoma", "240,240,240")
            End If
        End If

        'Container
        Dim _ListPropertyEditor_Container As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("Selected_Container"), ListPropertyEditor)
        If _ListPropertyEditor_Container.ListView IsNot Nothing Then
            Dim _vGridListEditor As GridListEditor = TryCast(_ListPropertyEditor_Container.ListView.Editor, GridListEditor)
            Dim _vGridView As DevExpress.XtraGrid.Views.Grid.GridView = _vGridListEditor.GridView
            If _vGridView IsNot Nothing Then
                _CRMEstate_Leads.DocumentBody = RTFTableCreator(_vGridView, "imcontainerim", _CRMEstate_Leads.DocumentBody, "8", "Tahoma", "240,240,240")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Puts the marker LilaLiba at the caret through the rich edit control, then replaces the
    ''' marker in DocumentBody with the table built from the CRMEstate_Leads_Immovables grid. The
    ''' replace works on DocumentBody, not on the control, so the marker has to be in DocumentBody
    ''' by then.
    ''' </summary>
    Private Sub aInsertGridToRTFCurrentPos_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aInsertGridToRTFCurrentPos.Execute

        Dim _CRMEstate_Leads As CRMEstate_Leads = TryCast(e.CurrentObject, CRMEstate_Leads)

        Dim _ListPropertyEditor As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("CRMEstate_Leads_Immovables"), ListPropertyEditor)
        Dim _ViewAction As DevExpress.ExpressApp.ListView = _ListPropertyEditor.ListView
        Dim _GridListEditor As GridListEditor = TryCast(_ViewAction.Editor, GridListEditor)
        Dim _GridView As DevExpress.XtraGrid.Views.Grid.GridView = _GridListEditor.GridView

        _RichEditControl.Document.InsertText(_RichEditControl.Document.CaretPosition, "LilaLiba")

        Dim _RTFTable As String
        _RTFTable = RTFTableCreatorCurrentPos(_GridView)

        Dim _Document As String

        _Document = _CRMEstate_Leads.DocumentBody

        ' Replace swaps every LilaLiba in the body, so a marker left over from an earlier run
        ' receives a table too.
        _Document = _CRMEstate_Leads.DocumentBody.Replace("LilaLiba", _RTFTable)

        ' Assigning an empty string first makes the final assignment a change of value, even when
        ' no marker was found and _Document equals the old text.
        _CRMEstate_Leads.DocumentBody = ""
        _CRMEstate_Leads.DocumentBody = _Document

    End Sub
    ''' <summary>
    ''' Returns an RTF table fragment: a header row of captions followed by one row per grid row.
    ''' Unlike RTFTableCreator, it walks Grid.Columns and checks Visible, passes the loop index
    ''' straight in as the row handle, has no group-row handling and sets no font size.
    ''' </summary>
    Private Function RTFTableCreatorCurrentPos(_Grid As DevExpress.XtraGrid.Views.Grid.GridView)
        Dim _sb_Rtftable As New StringBuilder()
        'Változók
        Dim _iTotalRow As Integer = _Grid.RowCount
        Dim _iTotalColumn As Integer = _Grid.Columns.Count
        ' Numbers rows for \irow and \irowband. The header is row 0.
        Dim _iCurrentRow As Integer = 0
        'Table Fejléc
        _sb_Rtftable.Append("\par\pard\plain\ql\par\trowd\irow" & _iCurrentRow & "\irowband" & _iCurrentRow & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")

        ' Header cell definitions, one per visible column, each with a fixed width of 3302 and
        ' shading from colour index 2.
        For i As Integer = 0 To _iTotalColumn - 1
            'Caración
            If _Grid.Columns(i).Visible Then
                _sb_Rtftable.Append("\clvertalt\clcbpat2\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth" + "3302" + "\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(i))
            End If
        Next

        'Cplumn caption
        For i As Integer = 0 To _iTotalColumn - 1
            If _Grid.Columns(i).Visible Then
                ' Captions are escaped with GeneralFunction.EscapeRtfText and set in bold. Each
                ' \cell closes one cell.
                _sb_Rtftable.Append(("\pard\plain\ql\intbl{\b\cf0" + GeneralFunction.EscapeRtfText(_Grid.Columns(i).Caption) + "}\b\cell"))
            End If
        Next

        ' A second row definition follows the header cells. The \row that ends the header is
        ' appended at the top of the row loop.
        _sb_Rtftable.Append("\trowd\irow" & _iCurrentRow & "\irowband" & _iCurrentRow & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")

        For i As Integer = 0 To _iTotalColumn - 1
            'Caración
            If _Grid.Columns(i).Visible Then
                _sb_Rtftable.Append("\clvertalt\clcbpat2\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth" + "3302" + "\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(i))

                'Break a soronkénytikarikát
            End If
        Next
        ' Data rows are numbered from 1.
        _iCurrentRow += 1

        ' Writes every row except the last, which is written after the loop so its definition can
        ' carry \lastrow. With RowCount 4, this loop covers rows 0 to 2 and row 3 follows.
        For j As Integer = 0 To (_iTotalRow - 2)
            _sb_Rtftable.Append("\row")
            For i As Integer = 0 To _iTotalColumn - 1
                If _Grid.Columns(i).Visible Then
                    ' Raw values from GetRowCellValue, with j as the row handle, are converted
                    ' with Convert.ToString and then escaped.
                    _sb_Rtftable.Append(("\pard\plain\ql\intbl{\cf0" + GeneralFunction.EscapeRtfText(Convert.ToString(_Grid.GetRowCellValue(j, _Grid.Columns(i)))) + "}\cell"))
                End If
            Next
            _sb_Rtftable.Append("\trowd\irow" & _iCurrentRow & "\irowband" & _iCurrentRow & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")

            For i As Integer = 0 To _iTotalColumn - 1
                'Caración
                If _Grid.Columns(i).Visible Then
                    ' Data row definitions carry no \clcbpat, so body cells have no shading.
                    _sb_Rtftable.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth" + "3302" + "\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(i))
                End If
            Next
            _iCurrentRow += 1
        Next

        _sb_Rtftable.Append("\row")
        For i As Integer = 0 To _iTotalColumn - 1
            If _Grid.Columns(i).Visible Then
                ' The last row reads row handle _iTotalRow - 1.
                _sb_Rtftable.Append(("\pard\plain\ql\intbl{\cf0" + GeneralFunction.EscapeRtfText(Convert.ToString(_Grid.GetRowCellValue(_iTotalRow - 1, _Grid.Columns(i)))) + "}\cell"))
            End If
        Next
        _sb_Rtftable.Append("\trowd\irow" & _iCurrentRow & "\irowband" & _iCurrentRow & "\lastrow\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")

        For i As Integer = 0 To _iTotalColumn - 1
            'Caración
            If _Grid.Columns(i).Visible Then
                _sb_Rtftable.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth" + "3302" + "\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(i))
            End If
        Next

        ' Closes the last row and opens a plain paragraph, so the text after the insertion point
        ' is not inside the table.
        _sb_Rtftable.Append("\row" + "\pard\plain\ql\par")
        'Visszatérési érték
        Return _sb_Rtftable.ToString

    End Function
    ''' <summary>
    ''' Resets the selected lead's DocumentBody to its group's template and saves it. The first
    ''' selected object must be a CRMEstate_Leads and a matching ImmovablesGroupsParameters must
    ''' exist. Otherwise the thrown message is shown in a message box and the commit is not reached.
    ''' </summary>
    Private Sub aRestoreDocumentTemplate_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aRestoreDocumentTemplate.Execute
        Try
            Dim _ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = View.ObjectSpace
            ' SelectedObjects(0) throws when nothing is selected, and the Catch shows that as a
            ' message box too.
            Dim _CRMEstate_Leads As CRMEstate_Leads = TryCast(View.SelectedObjects(0), CRMEstate_Leads)
            If _CRMEstate_Leads Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            Dim _vImmovablesGroupsParameters As ImmovablesGroupsParameters = _ObjectSpace.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups=?", _CRMEstate_Leads.ImmovablesPriceListHeader.ImmovablesGroups))
            If _vImmovablesGroupsParameters Is Nothing Then
                Throw New Exception("*Nincs beállítva ingatlancsoport paraméter!")
            End If

            ' The template overwrites the current body without merging, and a Nothing template
            ' leaves DocumentBody as Nothing.
            _CRMEstate_Leads.DocumentBody = _vImmovablesGroupsParameters.DocumentBody

            ' CommitChanges saves every pending change in this object space, not only
            ' DocumentBody.
            _ObjectSpace.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Replaces every occurrence of _Tag in _DocumentBody with an RTF table of the grid's visible
    ''' columns and rows, and returns the result. Without a colour table, "240,240,240" assumes that
    ''' colour sits at index 2. Otherwise the RGB is looked up, or appended, by ColorTablereplacement.
    ''' </summary>
    Public Function RTFTableCreator(_Grid As DevExpress.XtraGrid.Views.Grid.GridView, _Tag As String, _DocumentBody As String, Optional _FontSize As String = "8", Optional _FontType As String = "Tahoma", Optional _RGB As String = "240,240,240") As String
        'Visszaadott érték
        Dim _Document As String
        'Színkezelés
        Dim _Index As Integer
        If _RGB <> "240,240,240" OrElse _DocumentBody.Contains("{\colortbl") Then
            Dim listofcolor() As String
            'Parameter
            listofcolor = ColorTablereplacement(_DocumentBody, _RGB)
            ' ColorTablereplacement returns the colour's index as text in element 0. Element 1
            ' holds the document, with the colour appended if it was missing, and the rest of this
            ' method works on that document.
            _Index = Convert.ToInt32(listofcolor(0))
            _DocumentBody = listofcolor(1)
        Else
            _Index = 2
        End If
        'Font méret
        If _Grid.DataRowCount > 0 Then
            ' RTF \fs counts half-points, so a _FontSize of 8 becomes \fs16. A non-numeric size
            ' throws in Convert.ToInt32.
            Dim _FontSizeCalculated As Integer = Convert.ToInt32(_FontSize) * 2
            'Table Fejléc
            Dim _sb_Rtftable As New StringBuilder()
            'Változók
            Dim _iTotalRow As Integer = _Grid.RowCount
            ' RowCount, which includes group rows, drives the loops. DataRowCount only decides
            ' whether a table is built at all.
            Dim _iTotalDataRow As Integer = _Grid.DataRowCount
            Dim _iTotalColumn As Integer = _Grid.Columns.Count
            Dim _iCurrentRow As Integer = 0
            ' After the header loop this holds the highest visible column index, e.g. 4 for five
            ' visible columns. Group rows use it as the \cellx of their single cell.
            Dim _iBraceleftWidth As Integer = 0
            _sb_Rtftable.Append("\pard\plain\ql\par\trowd\irow" & _iCurrentRow & "\irowband" & _iCurrentRow & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
            ' Header cell definitions, one per visible column, each with a fixed width of 3302 and
            ' shading from colour index 2.
            For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                'Caración
                _sb_Rtftable.Append("\clvertalt\clcbpat2\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth" + "3302" + "\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(i))
                'Break a soronkénytikarikát
                If _iBraceleftWidth < i Then _iBraceleftWidth = i
            Next
            'Column caption
            For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                ' Captions are set in bold at the computed size and escaped with
                ' GeneralFunction.EscapeRtfText.
                _sb_Rtftable.Append(("\pard\plain\ql\intbl{\b\fs" & _FontSizeCalculated & "\cf0 " & GeneralFunction.EscapeRtfText(_Grid.Columns.View.VisibleColumns(i).Caption) & "}\b\cell"))
            Next
            _sb_Rtftable.Append("\trowd\irow" & _iCurrentRow & "\irowband" & _iCurrentRow & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
            ' The definition after the header cells shades them with _Index, the looked-up colour.
            ' The \row that closes the header is appended at the top of the loop below.
            For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                'Caración
                _sb_Rtftable.Append("\clvertalt\clcbpat" + CStr(_Index) + "\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth" + "3302" + "\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(i))
            Next

            'Újsor
            _iCurrentRow += 1
            ' j is a visible row index, GetVisibleRowHandle turns it into a handle, and IsGroupRow
            ' picks the layout. For example, two expanded groups of two rows give RowCount 6:
            ' indices 0 and 3 are group rows, and 1, 2, 4 and 5 are data rows. The loop covers 0
            ' to 4, and index 5 is handled after it.
            For j As Int16 = 0 To (_iTotalRow - 2)
                If (_Grid.IsGroupRow(_Grid.Columns.View.GetVisibleRowHandle(j))) Then
                    _sb_Rtftable.Append("\row")
                    ' A group row becomes one cell holding the group's display text. Its
                    ' definition uses width 9619 and \cellx _iBraceleftWidth.
                    _sb_Rtftable.Append(("\pard\plain\ql\intbl{\fs" & _FontSizeCalculated & "\cf0 " & GeneralFunction.EscapeRtfText(_Grid.GetGroupRowDisplayText(_Grid.Columns.View.GetVisibleRowHandle(j)).ToString) & "}\cell"))
                    _sb_Rtftable.Append("\trowd\irow" & _iCurrentRow & "\irowband" & _iCurrentRow & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trftsWidth1\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108\tblindtype3\tblind0")

                    'Break a soronkénytikarikát
                    _sb_Rtftable.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth" + "9619" + "\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(_iBraceleftWidth))

                    _iCurrentRow += 1
                Else
                    _sb_Rtftable.Append("\row")
                    For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                        ' Double and Boolean columns are special-cased. Every other type uses the
                        ' grid's display text, escaped.
                        If _Grid.Columns.View.VisibleColumns(i).ColumnType.FullName <> "System.Double" And _Grid.Columns.View.VisibleColumns(i).ColumnType.FullName <> "System.Boolean" Then
                            _sb_Rtftable.Append(("\pard\plain\ql\intbl{\fs" & _FontSizeCalculated & "\cf0 " & GeneralFunction.EscapeRtfText(_Grid.GetRowCellDisplayText(_Grid.Columns.View.GetVisibleRowHandle(j), _Grid.Columns.View.VisibleColumns(i))) & "}\cell"))

                            'Bizonyos esetekben jóvá kell tenni bool értékek megjelenítését
                        ElseIf _Grid.Columns.View.VisibleColumns(i).ColumnType.FullName = "System.Boolean" Then
                            ' Boolean cells show Van when the value equals True and Nincs in every
                            ' other case.
                            If _Grid.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(j), _Grid.Columns.View.VisibleColumns(i)) = True Then
                                _sb_Rtftable.Append(("\pard\plain\ql\intbl{\fs" & _FontSizeCalculated & "\cf0 " & "Van" & "}\cell"))
                            Else
                                _sb_Rtftable.Append(("\pard\plain\ql\intbl{\fs" & _FontSizeCalculated & "\cf0 " & "Nincs" & "}\cell"))
                            End If

                        Else
                            ' Double cells are formatted with #,##0.00, giving two decimals with
                            ' group separators (1234.5 gives 1,234.50 under comma grouping). The
                            ' text is then trimmed and right-aligned with \qr.
                            _sb_Rtftable.Append(("\pard\plain\ql\intbl{\fs" & _FontSizeCalculated & "\cf0" & "\qr " & LTrim(RTrim(Format(_Grid.Columns.View.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(j), _Grid.Columns.View.VisibleColumns(i)), "#,##0.00"))) & "}" & "\qr" & "\cell"))
                        End If
                    Next
                    ' Data row definitions have no \clcbpat, so data cells are unshaded.
                    _sb_Rtftable.Append("\trowd\irow" & _iCurrentRow & "\irowband" & _iCurrentRow & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
                    For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                        'Caración
                        _sb_Rtftable.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth" + "3302" + "\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(i))
                    Next
                    'Újsor
                    _iCurrentRow += 1
                End If
            Next
            ' The last visible row is written on its own. As a data row, its definition gets
            ' \lastrow. A final group row is written as in the loop, without \lastrow.
            If (_Grid.IsGroupRow(_Grid.Columns.View.GetVisibleRowHandle(_iTotalRow - 1))) Then
                _sb_Rtftable.Append("\row")
                _sb_Rtftable.Append(("\pard\plain\ql\intbl{\fs" & _FontSizeCalculated & "\cf0 " & GeneralFunction.EscapeRtfText(_Grid.GetGroupRowDisplayText(_Grid.Columns.View.GetVisibleRowHandle(_iTotalRow - 1)).ToString) & "}\cell"))
                _sb_Rtftable.Append("\trowd\irow" & _iCurrentRow & "\irowband" & _iCurrentRow & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trftsWidth1\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108\tblindtype3\tblind0")
                _sb_Rtftable.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth" + "9619" + "\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(_iBraceleftWidth))
            Else
                _sb_Rtftable.Append("\row")
                For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                    If _Grid.Columns.View.VisibleColumns(i).ColumnType.FullName <> "System.Double" And _Grid.Columns.View.VisibleColumns(i).ColumnType.FullName <> "System.Boolean" Then
                        _sb_Rtftable.Append(("\pard\plain\ql\intbl{\fs" & _FontSizeCalculated & "\cf0 " & GeneralFunction.EscapeRtfText(_Grid.Columns.View.GetRowCellDisplayText(_Grid.Columns.View.GetVisibleRowHandle(_iTotalRow - 1), _Grid.Columns.View.VisibleColumns(i))) & "}\cell"))

                        'Bizonyos esetekben jóvá kell tenni bool értékek megjelenítését
                    ElseIf _Grid.Columns.View.VisibleColumns(i).ColumnType.FullName = "System.Boolean" Then
                        If _Grid.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(_iTotalRow - 1), _Grid.Columns.View.VisibleColumns(i)) = True Then
                            _sb_Rtftable.Append(("\pard\plain\ql\intbl{\fs" & _FontSizeCalculated & "\cf0 " & "Van" & "}\cell"))
                        Else
                            _sb_Rtftable.Append(("\pard\plain\ql\intbl{\fs" & _FontSizeCalculated & "\cf0 " & "Nincs" & "}\cell"))
                        End If
                    Else
                        _sb_Rtftable.Append(("\pard\plain\ql\intbl{\fs" & _FontSizeCalculated & "\cf0" & "\qr " & LTrim(RTrim(Format(_Grid.Columns.View.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(_iTotalRow - 1), _Grid.Columns.View.VisibleColumns(i)), "#,##0.00"))) & "}" & "\qr" & "\cell"))
                    End If
                Next
                _sb_Rtftable.Append("\trowd\irow" & _iCurrentRow & "\irowband" & _iCurrentRow & "\lastrow\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
                For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                    'Caración
                    _sb_Rtftable.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth" + "3302" + "\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(i))
                Next

            End If

            ' Closes the last row and starts a plain paragraph, so the text that followed the tag
            ' stays outside the table.
            _sb_Rtftable.Append("\row" + "\pard\plain\ql")

            ' Every occurrence of _Tag gets the table, so repeated tags each receive a copy.
            _Document = _DocumentBody.Replace(_Tag, _sb_Rtftable.ToString)
            ' When the font table starts with Times New Roman as \f0, that name is replaced with
            ' _FontType. This changes every run in the document that uses \f0, not only the table.
            If _Document.Contains("\fonttbl{\f0 Times New Roman;") Then
                _Document = _Document.Replace("\fonttbl{\f0 Times New Roman;", "\fonttbl{\f0 " + _FontType + ";")
            End If
        Else
            ' With no data rows, the tag is replaced by a single space and no table is written.
            _Document = _DocumentBody.Replace(_Tag, " ")
        End If
        Return _Document
    End Function
    ''' <summary>
    ''' Finds or adds a colour in the document's colour table. _RGB is three comma-separated
    ''' numbers. The result is a two-element array holding the colour's index as text and the
    ''' possibly extended document.
    ''' </summary>
    Public Function ColorTablereplacement(_DocumentBody As String, _RGB As String) As String()
        Dim _arrayresult(1) As String
        Dim _listofcolor As String() = _RGB.Split(",")
        Dim _indexcolor As Integer = -1
        '\red240\green240\blue240 ;
        Dim _colortablevariable As String
        Dim _ColorTableData As String
        ' Same extraction as in the insert action: the text between {\colortbl and the first }
        ' after it.
        _ColorTableData = _DocumentBody.Remove(0, InStr(_DocumentBody, "{\colortbl") + "{\colortbl".Length - 1)
        _ColorTableData = _ColorTableData.Remove(InStr(_ColorTableData, "}") - 1)
        Dim listofcolor() As String
        listofcolor = _ColorTableData.Split(";")
        For _color As Integer = 0 To listofcolor.Length - 1
            ' A match must equal the entry exactly, including the space before the ;, as in
            ' \red240\green240\blue240 followed by a space. The loop keeps the last match, so with
            ' duplicate entries the highest index wins.
            If listofcolor(_color) = "\red" + _listofcolor(0) + "\green" + _listofcolor(1) + "\blue" + _listofcolor(2) + " " Then _indexcolor = _color
        Next
        If _indexcolor = -1 Then
            Dim _sb_Rtftable As New StringBuilder()
            _sb_Rtftable.Append("{\colortbl")
            For _color As Integer = 0 To listofcolor.Length - 2
                _sb_Rtftable.Append(listofcolor(_color) + ";")
            Next
            _sb_Rtftable.Append("\red" + _listofcolor(0) + "\green" + _listofcolor(1) + "\blue" + _listofcolor(2) + " ;}")
            _colortablevariable = "{\colortbl" + _ColorTableData + "}"
            _DocumentBody = _DocumentBody.Replace(_colortablevariable, _sb_Rtftable.ToString)
            ' The appended entry follows the Length - 1 kept entries, so its index is Length - 1.
            ' For the template's three split elements, that is 2.
            _arrayresult(0) = CStr(listofcolor.Length - 1)
            _arrayresult(1) = _DocumentBody
        Else
            ' For an existing colour, the document is returned unchanged.
            _arrayresult(0) = CStr(_indexcolor)
            _arrayresult(1) = _DocumentBody
        End If
        Return (_arrayresult)
    End Function

End Class
