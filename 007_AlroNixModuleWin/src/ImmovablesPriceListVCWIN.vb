' Fills a price-list header's rich-text body with RTF tables built from its four nested row grids,
' and adjusts how those grids behave while they are shown. The insert action does four things in
' order. It seeds a default RTF body when none exists, adds a light grey entry to the colour
' table, and substitutes the group's short name. It then passes each grid to RTFTableCreator,
' which swaps a placeholder word for a generated table. RTFTableCreator calls
' ColorTablereplacement only for a non-default shading colour; otherwise it relies on the grey
' that the action placed at colour index 2. A second action resets the body from the group's
' parameter object, and the detail view's rich-text control is captured once it is created.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Win
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraRichEdit
Imports System.Text
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Xpo
Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports gnostice.PDFOne
Imports DevExpress.Printing

Partial Public Class ImmovablesPriceListVCWIN
    Inherits ViewController
    ''' <summary>
    ''' Set by RichEditControlViewItem_ControlCreated once the detail view's rich-text editor
    ''' control exists; it is Nothing before then.
    ''' </summary>
    Private _RichEditControl As RichEditControl
    Private _GridListEditor As GridListEditor

    Public Sub New()
        InitializeComponent()
        ' InitializeComponent creates the designer components, including the actions handled
        ' below, so registering them has to come after it.
        Me.RegisterActions(components)
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Only the header detail view carries the rich-text body, so the hook is attached there
        ' alone.
        If Me.View.Id = "ImmovablesPriceListHeader_DetailView" Then

            Dim dView As DetailView = TryCast(Me.View, DetailView)
            If dView IsNot Nothing Then
                ' Takes the first RichEditPropertyEditor in the layout; its control is taken when
                ' ControlCreated fires rather than being read here.
                Dim rtfPropertyViewItem As ViewItem = dView.GetItems(Of RichEditPropertyEditor)()(0)
                If rtfPropertyViewItem IsNot Nothing Then
                    AddHandler rtfPropertyViewItem.ControlCreated, AddressOf RichEditControlViewItem_ControlCreated
                End If
            End If
        End If

    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The four nested row lists (suffixes A, O, G and C) are edited in place. Opening a row as
        ' a separate view is switched off, and changes are committed automatically instead of
        ' asking for confirmation.
        If Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsA_ListView" Or Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsO_ListView" Or Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsG_ListView" Or Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsC_ListView" Then
            ' The empty-string key is the same key OnDeactivated sets back to True; the keys must
            ' match for the controller to come back on.
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.WinModificationsController).ModificationsHandlingMode = DevExpress.ExpressApp.SystemModule.ModificationsHandlingMode.AutoCommit
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Restores the settings changed in OnActivated for the same four views, so other views in
        ' the frame get normal row opening and save confirmation again.
        If Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsA_ListView" Or Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsO_ListView" Or Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsG_ListView" Or Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsC_ListView" Then
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.WinModificationsController).ModificationsHandlingMode = DevExpress.ExpressApp.SystemModule.ModificationsHandlingMode.Confirmation
        End If
    End Sub

    ''' <summary>
    ''' Builds the printable price list into DocumentBody in place. The placeholders improjectim,
    ''' imapartmentsim, imofficesim, imgaragesim and imcontainerim are replaced in that order, and
    ''' each table call receives the body left by the previous one.
    ''' </summary>
    Private Sub aInsertAPriceListToDocument_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aInsertAPriceListToDocument.Execute
        Dim _DetailView As DetailView = DirectCast(Me.View, DetailView)
        Dim _CurrentObject As ImmovablesPriceListHeader = TryCast(e.CurrentObject, ImmovablesPriceListHeader)
        Dim _XPObjectSpace As XPObjectSpace = TryCast(MyClass.View.ObjectSpace, XPObjectSpace)
        Dim _SourceIndex As Integer = 0

        ' An empty body gets a minimal RTF document whose font table has Times New Roman as f0 and
        ' whose colour table holds black (index 0) and blue (index 1); RTFTableCreator later
        ' relies on both.
        If _CurrentObject.DocumentBody Is Nothing Then _CurrentObject.DocumentBody = "{\rtf1\deff0{\fonttbl{\f0 Times New Roman;}}{\colortbl\red0\green0\blue0 ;\red0\green0\blue255 ;}{\*\listoverridetable}{\stylesheet {\ql\cf0 Normal;}{\*\cs1\cf0 Default Paragraph Font;}{\*\cs2\sbasedon1\cf0 Line Number;}{\*\cs3\ul\cf1 Hyperlink;}}\sectd\pard\plain\ql{\cf0 }\par\pard\plain\ql\par\pard\plain\ql\par}"

        Dim colortablecontent As String
        ' InStr is 1-based, so InStr plus the tag length minus 1 is the count of characters up to
        ' and including {\colortbl. For example, a tag at 0-based position 6 gives InStr 7, and 7
        ' + 10 - 1 = 16 characters are removed. The next line cuts at the first closing brace,
        ' leaving only the entries.
        Dim strColorTableCriteria As String = _CurrentObject.DocumentBody.Remove(0, InStr(_CurrentObject.DocumentBody, "{\colortbl") + "{\colortbl".Length - 1)
        strColorTableCriteria = strColorTableCriteria.Remove(InStr(strColorTableCriteria, "}") - 1)
        ' Every entry ends with a semicolon, so the split leaves an empty last piece. The default
        ' table gives three pieces: the black entry, the blue entry and an empty string.
        Dim strColorTableList As String() = strColorTableCriteria.Split(New Char() {";"c})
        Dim strNewColorTableCriteria As New System.Text.StringBuilder
        strNewColorTableCriteria.Append("{\colortbl")
        ' Stopping at Length - 2 drops that empty tail before the new colour is appended.
        For ib As Integer = 0 To strColorTableList.Length - 2
            strNewColorTableCriteria.Append(strColorTableList(ib) + ";")
        Next
        ' With the default table the light grey lands at index 2, the index RTFTableCreator
        ' hardcodes for header backgrounds and the default shading. The entry is appended on every
        ' run, and entries already present keep their indices.
        strNewColorTableCriteria.Append("\red240\green240\blue240 ;}")
        ' Reassembles the exact original substring so that Replace swaps the old table for the
        ' extended one.
        colortablecontent = "{\colortbl" & strColorTableCriteria & "}"
        _CurrentObject.DocumentBody = _CurrentObject.DocumentBody.Replace(colortablecontent, strNewColorTableCriteria.ToString)

        ' improjectim is the placeholder for the immovables group's short name.
        _CurrentObject.DocumentBody = _CurrentObject.DocumentBody.Replace("improjectim", _CurrentObject.ImmovablesGroups.ShortName)
        '--Lakás
        Dim Apartments As ListPropertyEditor = DirectCast(TryCast(MyClass.View, DevExpress.ExpressApp.DetailView).FindItem("ImmovablesPriceListRowsA"), ListPropertyEditor)
        ' Each section reads the grid as currently displayed, including its grouping, sorting and
        ' visible columns. A section whose list view has not been created is skipped, and its
        ' placeholder stays in the body.
        If Apartments.ListView IsNot Nothing Then
            Dim lstView As ListView = Apartments.ListView
            Dim ListPropertyEditor As GridListEditor = TryCast(lstView.Editor, GridListEditor)
            Dim grdView As GridView = ListPropertyEditor.GridView
            If grdView IsNot Nothing Then
                ' The default grey RGB makes RTFTableCreator use colour index 2 without touching
                ' the colour table again.
                _CurrentObject.DocumentBody = RTFTableCreator(grdView, "imapartmentsim", _CurrentObject.DocumentBody, "8", "Tahoma", "240,240,240")
            End If
        End If
        '--Iroda
        Dim Offices As ListPropertyEditor = DirectCast(TryCast(MyClass.View, DevExpress.ExpressApp.DetailView).FindItem("ImmovablesPriceListRowsO"), ListPropertyEditor)
        If Offices.ListView IsNot Nothing Then
            Dim lstView As ListView = Offices.ListView
            Dim ListPropertyEditor As GridListEditor = TryCast(lstView.Editor, GridListEditor)
            Dim grdView As GridView = ListPropertyEditor.GridView
            If grdView IsNot Nothing Then
                _CurrentObject.DocumentBody = RTFTableCreator(grdView, "imofficesim", _CurrentObject.DocumentBody, "8", "Tahoma", "240,240,240")
            End If
        End If
        '--Garázs
        Dim Garages As ListPropertyEditor = DirectCast(TryCast(MyClass.View, DevExpress.ExpressApp.DetailView).FindItem("ImmovablesPriceListRowsG"), ListPropertyEditor)
        If Garages.ListView IsNot Nothing Then
            Dim lstView As ListView = Garages.ListView
            Dim ListPropertyEditor As GridListEditor = TryCast(lstView.Editor, GridListEditor)
            Dim grdView As GridView = ListPropertyEditor.GridView
            If grdView IsNot Nothing Then
                _CurrentObject.DocumentBody = RTFTableCreator(grdView, "imgaragesim", _CurrentObject.DocumentBody, "8", "Tahoma", "240,240,240")
            End If
        End If
        '--Födém
        Dim Containers As ListPropertyEditor = DirectCast(TryCast(MyClass.View, DevExpress.ExpressApp.DetailView).FindItem("ImmovablesPriceListRowsC"), ListPropertyEditor)
        If Containers.ListView IsNot Nothing Then
            Dim lstView As ListView = Containers.ListView
            Dim ListPropertyEditor As GridListEditor = TryCast(lstView.Editor, GridListEditor)
            Dim grdView As GridView = ListPropertyEditor.GridView
            If grdView IsNot Nothing Then
                _CurrentObject.DocumentBody = RTFTableCreator(grdView, "imcontainerim", _CurrentObject.DocumentBody, "8", "Tahoma", "240,240,240")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Renders a grid's visible rows as an RTF table and substitutes it for every occurrence of
    ''' _Tag. Each row is written as a definition, its cell texts and a second definition. The \row
    ''' that closes a row is appended at the start of the next one. Group rows become a single
    ''' spanning cell, and data rows get one cell per visible column. With no data rows the tag
    ''' becomes a single space.
    ''' </summary>
    Public Function RTFTableCreator(_Grid As GridView, _Tag As String, _DocumentBody As String, Optional _FontSize As String = "8", Optional _FontType As String = "Tahoma", Optional _RGB As String = "240,240,240") As String
        Dim strDocumentBody As String
        Dim LColorInt As Integer


        ' Only a non-default colour goes through the colour table. The default relies on the grey
        ' placed at index 2 by the insert action, so a body whose table was not extended that way
        ' gets whatever colour sits at index 2.
        If _RGB <> "240,240,240" Then
            Dim _colortable As String() = ColorTablereplacement(_DocumentBody, _RGB)
            ' ColorTablereplacement returns the index as text in element 0 and the possibly
            ' updated body in element 1.
            LColorInt = Convert.ToInt32(_colortable(0))
            _DocumentBody = _colortable(1)
        Else
            LColorInt = 2
        End If

        ' DataRowCount counts data rows only. RowCount, used below, counts every visible row
        ' including group rows, and it drives the loop.
        If _Grid.DataRowCount > 0 Then
            ' RTF \fs is measured in half-points, so a font size of 8 becomes \fs16.
            Dim LabelFontSize = Convert.ToInt32(_FontSize) * 2
            Dim StrRTF As New System.Text.StringBuilder
            Dim GRowCount As Integer
            Dim RowCount As Integer
            Dim ColCount As Integer
            Dim GProgress As Integer
            Dim LastI As Integer
            GRowCount = _Grid.RowCount
            RowCount = _Grid.RowCount
            ColCount = _Grid.Columns.Count
            GProgress = 0
            LastI = 0

            ' Opens the header row with single 10-twip borders on all sides; irow and irowband
            ' start at 0, and GProgress numbers the rows that follow.
            StrRTF.Append("\pard\plain\ql\par\trowd\irow" + CStr(GProgress) + "\irowband" + CStr(GProgress) + "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
            For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                ' Header cells use background colour index 2 regardless of _RGB. The \cellx value
                ' is the column's position (0, 1, 2 and so on). LastI ends at the highest visible
                ' column index and is reused as the right edge of spanning group cells.
                StrRTF.Append("\clvertalt\clcbpat2\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(i))
                If LastI < i Then LastI = i
            Next
            For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                StrRTF.Append("\pard\plain\ql\intbl{\b\fs" + LabelFontSize.ToString + "\cf0 " + _Grid.Columns.View.VisibleColumns(i).Caption + "}\b\cell")
            Next
            ' The header's trailing definition is the one shaded with LColorInt; the \row that
            ' closes the header is appended at the start of the loop below.
            StrRTF.Append("\trowd\irow" + CStr(GProgress) + "\irowband" + CStr(GProgress) + "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
            For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                StrRTF.Append("\clvertalt\clcbpat" + LColorInt.ToString + "\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(i))
            Next
            GProgress = GProgress + 1
            ' Walks every visible row except the last by visible index; GetVisibleRowHandle turns
            ' that index into the row handle the grid accessors need. The last row is written
            ' after the loop so its definition can carry \lastrow. With a single visible row this
            ' loop runs zero times.
            For i As Int16 = 0 To GRowCount - 2
                ' A group row becomes one cell holding the group's display text. Its definition
                ' has a single 9619-wide cell ending at LastI, so the cell spans the table.
                If _Grid.IsGroupRow(_Grid.Columns.View.GetVisibleRowHandle(i)) Then
                    StrRTF.Append("\row")
                    StrRTF.Append("\pard\plain\ql\intbl{\fs" + LabelFontSize.ToString + "\cf0 " + GeneralFunction.EscapeRtfText(_Grid.GetGroupRowDisplayText(_Grid.Columns.View.GetVisibleRowHandle(i)).ToString) & "}\cell")
                    StrRTF.Append("\trowd\irow" + CStr(GProgress) + "\irowband" + CStr(GProgress) + "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trftsWidth1\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108\tblindtype3\tblind0")
                    StrRTF.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth9619\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(LastI))
                    GProgress = GProgress + 1
                Else
                    StrRTF.Append("\row")
                    For j As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                        ' Columns of any type other than System.Double and System.Boolean,
                        ' including integer and decimal types, print the grid's display text
                        ' escaped for RTF.
                        If (_Grid.Columns.View.VisibleColumns(j).ColumnType.FullName <> "System.Double" And _Grid.Columns.View.VisibleColumns(j).ColumnType.FullName <> "System.Boolean") Then
                            StrRTF.Append("\pard\plain\ql\intbl{\fs" + LabelFontSize.ToString + "\cf0 " + GeneralFunction.EscapeRtfText(_Grid.GetRowCellDisplayText(_Grid.Columns.View.GetVisibleRowHandle(i), _Grid.Columns.View.VisibleColumns(j))) + "}\cell")
                        ElseIf _Grid.Columns.View.VisibleColumns(j).ColumnType.FullName = "System.Boolean" Then

                            ' Boolean cells print Van for True and Nincs for anything else.
                            If _Grid.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(i), _Grid.Columns.View.VisibleColumns(j)) = True Then
                                StrRTF.Append("\pard\plain\ql\intbl{\fs" + LabelFontSize.ToString + "\cf0 Van}\cell")
                            Else
                                StrRTF.Append("\pard\plain\ql\intbl{\fs" + LabelFontSize.ToString + "\cf0 Nincs}\cell")
                            End If
                        Else
                            ' Doubles are right-aligned and formatted with digit grouping and two
                            ' decimals, using the current culture; for example, 1234567.5 gives
                            ' 1,234,567.50 under an English culture.
                            StrRTF.Append("\pard\plain\ql\intbl{\fs" + LabelFontSize.ToString + "\cf0\qr " + LTrim(RTrim(Format(_Grid.Columns.View.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(i), _Grid.Columns.View.VisibleColumns(j)), "#,##0.00"))) + "}\qr\cell")
                        End If
                    Next
                    ' Trailing definition for the data row, without shading; GProgress then moves
                    ' on to the next row number.
                    StrRTF.Append("\trowd\irow" + CStr(GProgress) + "\irowband" + CStr(GProgress) + "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
                    For k As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                        StrRTF.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(k))
                    Next
                    GProgress = GProgress + 1
                End If

            Next
            ' Gives the last visible row, at visible index RowCount - 1, the same handling as the
            ' loop body.
            If _Grid.IsGroupRow(_Grid.Columns.View.GetVisibleRowHandle(RowCount - 1)) Then
                StrRTF.Append("\row")
                StrRTF.Append("\pard\plain\ql\intbl{\fs" + LabelFontSize.ToString + "\cf0 " + GeneralFunction.EscapeRtfText(_Grid.GetGroupRowDisplayText(_Grid.Columns.View.GetVisibleRowHandle(RowCount - 1)).ToString) & "}\cell")
                StrRTF.Append("\trowd\irow" + CStr(GProgress) + "\irowband" + CStr(GProgress) + "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trftsWidth1\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108\tblindtype3\tblind0")
                StrRTF.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth9619\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(LastI))
            Else
                StrRTF.Append("\row")
                For j As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                    If (_Grid.Columns.View.VisibleColumns(j).ColumnType.FullName <> "System.Double" And _Grid.Columns.View.VisibleColumns(j).ColumnType.FullName <> "System.Boolean") Then
                        StrRTF.Append("\pard\plain\ql\intbl{\fs" + LabelFontSize.ToString + "\cf0 " + GeneralFunction.EscapeRtfText(_Grid.Columns.View.GetRowCellDisplayText(_Grid.Columns.View.GetVisibleRowHandle(RowCount - 1), _Grid.Columns.View.VisibleColumns(j))) + "}\cell")
                    ElseIf _Grid.Columns.View.VisibleColumns(j).ColumnType.FullName = "System.Boolean" Then
                        If _Grid.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(RowCount - 1), _Grid.Columns.View.VisibleColumns(j)) = True Then
                            StrRTF.Append("\pard\plain\ql\intbl{\fs" + LabelFontSize.ToString + "\cf0 Van}\cell")
                        Else
                            StrRTF.Append("\pard\plain\ql\intbl{\fs" + LabelFontSize.ToString + "\cf0 Nincs}\cell")
                        End If
                    Else
                        StrRTF.Append("\pard\plain\ql\intbl{\fs" + LabelFontSize.ToString + "\cf0\qr " + LTrim(RTrim(Format(_Grid.Columns.View.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(RowCount - 1), _Grid.Columns.View.VisibleColumns(j)), "#,##0.00"))) + "}\qr\cell")
                    End If
                Next
                ' \lastrow marks this definition as the table's final row; the group-row branch
                ' above does not add it.
                StrRTF.Append("\trowd\irow" + CStr(GProgress) + "\irowband" + CStr(GProgress) + "\lastrow\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
                For k As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                    StrRTF.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(k))
                Next
            End If
            ' Closes the last row and resets the paragraph, so the text after the tag falls
            ' outside the table.
            StrRTF.Append("\row\pard\plain\ql")

            ' Replace substitutes every occurrence of the tag, so a placeholder used twice
            ' receives two copies of the table.
            strDocumentBody = _DocumentBody.Replace(_Tag, StrRTF.ToString)
            ' Switches the document's default font f0 to _FontType. Once it has been replaced,
            ' later calls find no Times New Roman entry and leave the font table as it is.
            If strDocumentBody.Contains("\fonttbl{\f0 Times New Roman;") Then
                strDocumentBody = strDocumentBody.Replace("\fonttbl{\f0 Times New Roman;", "\fonttbl{\f0 " + _FontType + ";")
            End If
        Else
            ' An empty grid still removes the placeholder, leaving a space in its place.
            strDocumentBody = _DocumentBody.Replace(_Tag, " ")
        End If
        Return strDocumentBody
    End Function

    ''' <summary>
    ''' Finds or adds an RGB colour in the body's colour table and returns its index as text
    ''' together with the body. _RGB must be three comma-separated numbers.
    ''' </summary>
    Public Function ColorTablereplacement(_DocumentBody As String, _RGB As String) As String()
        Dim strReturnColor(1) As String
        Dim stringRGB As String() = _RGB.Split(New Char() {(",")})
        Dim ColorCorrect As Integer = -1
        ' Extracts the entries between {\colortbl and the first closing brace, in the same way as
        ' the insert action.
        Dim strColorTableCriteria As String = _DocumentBody.Remove(0, InStr(_DocumentBody, "{\colortbl") + "{\colortbl".Length - 1)
        strColorTableCriteria = strColorTableCriteria.Remove(InStr(strColorTableCriteria, "}") - 1)
        Dim strColorTableList As String() = strColorTableCriteria.Split(New Char() {";"c})
        For Ic As Integer = 0 To strColorTableList.Length - 1
            ' An entry matches only when written exactly as \redR\greenG\blueB followed by a
            ' space, the form this class writes. The loop does not stop early, so when several
            ' entries match, the last one wins.
            If strColorTableList(Ic) = "\red" + stringRGB(0) + "\green" + stringRGB(1) + "\blue" + stringRGB(2) + " " Then ColorCorrect = Ic
        Next

        Dim strNewColorTableCriteria As New System.Text.StringBuilder
        If ColorCorrect = -1 Then
            strNewColorTableCriteria.Append("{\colortbl")
            For ib As Integer = 0 To strColorTableList.Length - 2
                strNewColorTableCriteria.Append(strColorTableList(ib) + ";")
            Next
            'close color table
            strNewColorTableCriteria.Append("\red" + stringRGB(0) + "\green" + stringRGB(1) + "\blue" + stringRGB(2) + " ;}")
            Dim colortablecontent As String
            colortablecontent = "{\colortbl" & strColorTableCriteria & "}"
            _DocumentBody = _DocumentBody.Replace(colortablecontent, strNewColorTableCriteria.ToString)
            ' The new colour takes the slot of the empty tail piece. For example, a two-entry
            ' table splits into three pieces, so the new colour becomes index 2.
            strReturnColor(0) = strColorTableList.Length - 1
            strReturnColor(1) = _DocumentBody
        Else
            strReturnColor(0) = ColorCorrect
            strReturnColor(1) = _DocumentBody
        End If
        Return strReturnColor
    End Function

    ''' <summary>
    ''' Builds an RTF table from every column whose Visible flag is set, wrapped in \par on both
    ''' sides. Cells hold raw values read with GetRowCellValue and ToString, and there is no font
    ''' size, escaping or group-row handling. The header cells and the header's trailing definition
    ''' both use colour index 2.
    ''' </summary>
    Private Function RTFTableCreatorCurrentPos(_Grid As GridView)
        Dim StrRTF As New System.Text.StringBuilder
        Dim GRowCount As Integer = _Grid.RowCount
        Dim ColCount As Integer = _Grid.Columns.Count
        Dim GProgress As Integer = 0


        StrRTF.Append("\par\pard\plain\ql\par\trowd\irow" + CStr(GProgress) + "\irowband" + CStr(GProgress) + "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
        For i As Integer = 0 To ColCount - 1
            If _Grid.Columns(i).Visible = True Then StrRTF.Append("\clvertalt\clcbpat2\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(i))
        Next
        For i As Integer = 0 To ColCount - 1
            If _Grid.Columns(i).Visible = True Then StrRTF.Append("\pard\plain\ql\intbl{\b\cf0" + _Grid.Columns(i).Caption + "}\b\cell")
        Next
        StrRTF.Append("\trowd\irow" + CStr(GProgress) + "\irowband" + CStr(GProgress) + "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
        For i As Integer = 0 To ColCount - 1
            If _Grid.Columns(i).Visible = True Then StrRTF.Append("\clvertalt\clcbpat2\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(i))
        Next
        GProgress = GProgress + 1
        ' As in RTFTableCreator, the loop covers all rows but the last, which is written
        ' afterwards with \lastrow; the loop index is passed straight in as a row handle.
        For i As Integer = 0 To GRowCount - 2
            StrRTF.Append("\row")
            For j As Integer = 0 To ColCount - 2
                If _Grid.Columns(j).Visible = True Then StrRTF.Append("\pard\plain\ql\intbl{\cf0" + _Grid.GetRowCellValue(i, _Grid.Columns(j)).ToString & "}\cell")
            Next
            StrRTF.Append("\trowd\irow" + CStr(GProgress) + "\irowband" + CStr(GProgress) + "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
            For k As Integer = 0 To ColCount - 1
                If _Grid.Columns(k).Visible = True Then StrRTF.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(k))
            Next
            GProgress = GProgress + 1
        Next
        StrRTF.Append("\row")
        For j As Integer = 0 To ColCount - 2
            If _Grid.Columns(j).Visible = True Then StrRTF.Append("\pard\plain\ql\intbl{\cf0" + _Grid.GetRowCellValue(GRowCount - 1, _Grid.Columns(j)).ToString & "}\cell")
        Next
        StrRTF.Append("\trowd\irow" + CStr(GProgress) + "\irowband" + CStr(GProgress) + "\lastrow\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
        For k As Integer = 0 To ColCount - 1
            If _Grid.Columns(k).Visible = True Then StrRTF.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" + CStr(k))
        Next
        StrRTF.Append("\row\pard\plain\ql\par")
        Return StrRTF.ToString
    End Function

    ''' <summary>
    ''' Replaces the body with the price-list template stored on the parameter object for the
    ''' header's immovables group, discarding any edits made to the body.
    ''' </summary>
    Private Sub aRestorePriceListTemplate_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aRestorePriceListTemplate.Execute
        Try
            Dim _XPObjectSpace As XPObjectSpace = DirectCast(MyClass.View.ObjectSpace, XPObjectSpace)
            Dim _CurrentObject As ImmovablesPriceListHeader = TryCast(e.SelectedObjects(0), ImmovablesPriceListHeader)

            Dim _ImmovablesGroupsParameters As ImmovablesGroupsParameters = _XPObjectSpace.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups=?", _CurrentObject.ImmovablesGroups))
            ' A missing parameter object raises an exception whose message the Catch below shows,
            ' and the body is left unchanged.
            If _ImmovablesGroupsParameters Is Nothing Then Throw New Exception("*Nincsen beállítva az adott ingatlancsoporthoz a paraméterek!")

            _CurrentObject.DocumentBody = _ImmovablesGroupsParameters.DocumentBodyPriceList
        Catch ex As Exception
            ' Any failure, including an empty selection, is reported in a message box rather than
            ' passed on.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub RichEditControlViewItem_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)
        ' The view item's control is a RichEditUserControl that wraps the actual RichEditControl,
        ' and that inner control is what gets kept.
        Dim control = (DirectCast(sender, ViewItem)).Control
        _RichEditControl = (TryCast(control, RichEditUserControl)).RichEditControl
    End Sub

End Class
