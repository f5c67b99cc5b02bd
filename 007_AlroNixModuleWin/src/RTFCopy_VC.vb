' Adds a list-view action that exports the current grid to an HTML file in the temp folder and
' stores that file's text on the current user's RTFCopy record. If the user has no such record
' yet, the action creates one. RTFTableCreator builds an RTF table fragment from a GridView and
' works on its own, separately from the action. The fragment starts with a header row of visible
' column captions and then has one row per visible row. Group rows become single-cell rows holding
' the group text, and data rows render each visible column according to its type.
Imports System.Text
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraRichEdit
Imports DevExpress.Data.Filtering

Public Class RTFCopy_VC
    Inherits ViewController

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Controls Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aGetGridToRTFText = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aGetGridToRTFText
        '
        Me.aGetGridToRTFText.Caption = "aGet Grid To RTFText"
        Me.aGetGridToRTFText.ConfirmationMessage = Nothing
        Me.aGetGridToRTFText.Id = "aGetGridToRTFText"
        Me.aGetGridToRTFText.ImageName = Nothing
        Me.aGetGridToRTFText.Shortcut = Nothing
        Me.aGetGridToRTFText.Tag = Nothing
        Me.aGetGridToRTFText.TargetObjectsCriteria = Nothing
        Me.aGetGridToRTFText.TargetViewId = Nothing
        Me.aGetGridToRTFText.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aGetGridToRTFText.ToolTip = Nothing
        Me.aGetGridToRTFText.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        Me.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
    End Sub
    Friend WithEvents aGetGridToRTFText As DevExpress.ExpressApp.Actions.SimpleAction

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub

    Private Sub aGetGridToRTFText_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aGetGridToRTFText.Execute
        ' Each cast below ends the action silently when the view is not a list view, the editor is
        ' not a GridListEditor, or there is no GridView.
        Dim _ListView As ListView = TryCast(Me.View, ListView)
        If _ListView IsNot Nothing Then
            Dim myColumnView As DevExpress.ExpressApp.Win.Editors.GridListEditor = TryCast(_ListView.Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor)
            If myColumnView IsNot Nothing Then
                Dim myColumnViewFoView As DevExpress.XtraGrid.Views.Grid.GridView = myColumnView.GridView
                If myColumnViewFoView IsNot Nothing Then
                    ' The file name is fixed, so every run overwrites the same Grid.html in the
                    ' temp folder and reads it back straight away.
                    Dim TmpName As String = System.IO.Path.GetTempPath() & "Grid.html"
                    myColumnViewFoView.ExportToHtml(TmpName)

                    ' A separate object space is used so that committing the copy does not touch
                    ' the view's own pending changes.
                    Using ObjectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
                    Dim _User As User = DirectCast(DevExpress.ExpressApp.SecuritySystem.CurrentUser, User)
                    ' The current user is fetched into this object space before being used as a
                    ' criteria value. This finds the user's existing RTFCopy, and a new record is
                    ' created only when none is found.
                    Dim _RTFCopy As RTFCopy = ObjectSpace.FindObject(Of RTFCopy)(CriteriaOperator.Parse("UserCreated=?", ObjectSpace.GetObject(Of User)(_User)))
                    If _RTFCopy Is Nothing Then
                        _RTFCopy = New RTFCopy(ObjectSpace.Session)
                    End If

                    ' RTFString receives the text of the HTML export rather than RTF, replacing
                    ' any earlier content.
                    _RTFCopy.RTFString = System.IO.File.ReadAllText(TmpName)
                    ObjectSpace.CommitChanges()
                    End Using
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns an empty string when the grid has no data rows. Otherwise, it returns a table
    ''' fragment whose rows are written as cells followed by their \trowd definition, with each \row
    ''' closing the previous row.
    ''' </summary>
    Public Function RTFTableCreator(ByVal _Grid As GridView, Optional ByVal _FontSize As String = "8", Optional ByVal _FontType As String = "Tahoma") As String
        Dim _ReturnValue As New System.Text.StringBuilder
        ' Fixed background color index written as \clcbpat in the second header row definition.
        Dim LastGroup As Integer = 2

        If _Grid.DataRowCount > 0 Then
            ' RTF \fs takes half-points, so the default "8" becomes 16; a non-numeric size makes
            ' Convert.ToInt32 throw.
            Dim intNagy As Integer = Convert.ToInt32(_FontSize) * 2
            ' RowCount counts group rows as well as data rows, so it drives the loop over visible
            ' row indexes.
            Dim iMaxRows As Integer = _Grid.RowCount
            Dim iMaxDataRows As Integer = _Grid.DataRowCount
            Dim iMaxColumns As Integer = _Grid.Columns.Count
            Dim RowNum As Integer = 0
            ' Ends as the last visible column index (3 columns give 2). Group rows use it as the
            ' \cellx value for their single spanning cell.
            Dim iMaxColNedd As Integer = 0
            ' Fejléc kiírása
            _ReturnValue.Append("\pard\plain\ql\par\trowd\irow" & RowNum & "\irowband" & RowNum & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
            For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                ' The value after \cellx is the loop index itself, so the boundaries written are
                ' 0, 1, 2 and so on.
                _ReturnValue.Append("\clvertalt\clcbpat2\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" & i)
                If iMaxColNedd < i Then
                    iMaxColNedd = i
                End If
            Next

            For x As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                _ReturnValue.Append("\pard\plain\ql\intbl{\b\fs" & intNagy & "\cf0 " & _Grid.Columns.View.VisibleColumns.Item(x).Caption & "}\b\cell")

            Next
            ' The header row's definition follows its caption cells. The matching \row is emitted
            ' at the start of the next row, and the final \row closes the last one.
            _ReturnValue.Append("\trowd\irow" & RowNum & "\irowband" & RowNum & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
            For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                _ReturnValue.Append("\clvertalt\clcbpat" & LastGroup & "\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" & i)
            Next
            ' RowNum numbers the \irow and \irowband values, increasing by one after each row
            ' written.
            RowNum += 1
            ' Covers every visible index except the last, which is written separately so a data
            ' row can carry \lastrow. The counter is a Short, so the upper index must fit in that
            ' range. With one visible row the loop does not run.
            For i As Short = 0 To iMaxRows - 2
                ' Each visible index is converted to a row handle before checking whether it is a
                ' group row.
                If _Grid.IsGroupRow(_Grid.Columns.View.GetVisibleRowHandle(i)) Then
                    _ReturnValue.Append("\row")

                    ' Group text is escaped through GeneralFunction.EscapeRtfText so braces and
                    ' backslashes in values cannot break the RTF.
                    _ReturnValue.Append("\pard\plain\ql\intbl{\fs" & intNagy & "\cf0 " & GeneralFunction.EscapeRtfText(_Grid.GetGroupRowDisplayText(_Grid.Columns.View.GetVisibleRowHandle(i)).ToString()) & "}\cell")
                    _ReturnValue.Append("\trowd\irow" & RowNum & "\irowband" & RowNum & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trftsWidth1\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108\tblindtype3\tblind0")
                    ' A group row is one wide cell (9619) instead of one 3302-wide cell per
                    ' column.
                    _ReturnValue.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth9619\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" & iMaxColNedd)
                    RowNum += 1
                Else
                    ' Adatsor kiírása
                    _ReturnValue.Append("\row")
                    For x As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                        ' Columns are dispatched by exact type name. Booleans print "Van" or
                        ' "Nincs", Doubles are formatted, and every other type, including Decimal
                        ' and Single, uses the grid's display text.
                        If _Grid.Columns.View.VisibleColumns.Item(x).ColumnType.FullName <> "System.Double" And _Grid.Columns.View.VisibleColumns.Item(x).ColumnType.FullName <> "System.Boolean" Then
                            _ReturnValue.Append("\pard\plain\ql\intbl{\fs" & intNagy & "\cf0 " & GeneralFunction.EscapeRtfText(_Grid.GetRowCellDisplayText(_Grid.Columns.View.GetVisibleRowHandle(i), _Grid.Columns.View.VisibleColumns.Item(x))) & "}\cell")
                        ElseIf _Grid.Columns.View.VisibleColumns.Item(x).ColumnType.FullName = "System.Boolean" Then
                            If _Grid.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(i), _Grid.Columns.View.VisibleColumns.Item(x)) = True Then
                                _ReturnValue.Append("\pard\plain\ql\intbl{\fs" & intNagy & "\cf0 Van}\cell")
                            Else
                                _ReturnValue.Append("\pard\plain\ql\intbl{\fs" & intNagy & "\cf0 Nincs}\cell")
                            End If
                        Else
                            ' Doubles use the "#,##0.00" pattern under the current culture and are
                            ' right-aligned with \qr. For example, 1234.5 becomes 1,234.50 with US
                            ' separators.
                            _ReturnValue.Append("\pard\plain\ql\intbl{\fs" & intNagy & "\cf0\qr " & LTrim(RTrim(Format(_Grid.Columns.View.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(i), _Grid.Columns.View.VisibleColumns.Item(x)), "#,##0.00"))) & "}\qr\cell")
                        End If
                    Next
                    ' The data row's definition mirrors the header: one 3302-wide cell per visible
                    ' column, written after the cells.
                    _ReturnValue.Append("\trowd\irow" & RowNum & "\irowband" & RowNum & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
                    For Li As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                        _ReturnValue.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" & Li)
                    Next
                    RowNum += 1
                End If
            Next
            ' Utolsó sor írása külön
            If _Grid.IsGroupRow(_Grid.Columns.View.GetVisibleRowHandle(iMaxRows - 1)) Then
                _ReturnValue.Append("\row")

                _ReturnValue.Append("\pard\plain\ql\intbl{\fs" & intNagy & "\cf0 " & GeneralFunction.EscapeRtfText(_Grid.GetGroupRowDisplayText(_Grid.Columns.View.GetVisibleRowHandle(iMaxRows - 1)).ToString()) & "}\cell")
                _ReturnValue.Append("\trowd\irow" & RowNum & "\irowband" & RowNum & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trftsWidth1\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108\tblindtype3\tblind0")
                _ReturnValue.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth9619\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" & iMaxColNedd)
            Else
                ' Adatsor kiírása
                _ReturnValue.Append("\row")
                For x As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                    If _Grid.Columns.View.VisibleColumns.Item(x).ColumnType.FullName <> "System.Double" And _Grid.Columns.View.VisibleColumns.Item(x).ColumnType.FullName <> "System.Boolean" Then
                        _ReturnValue.Append("\pard\plain\ql\intbl{\fs" & intNagy & "\cf0 " & GeneralFunction.EscapeRtfText(_Grid.Columns.View.GetRowCellDisplayText(_Grid.Columns.View.GetVisibleRowHandle(iMaxRows - 1), _Grid.Columns.View.VisibleColumns.Item(x))) & "}\cell")
                    ElseIf _Grid.Columns.View.VisibleColumns.Item(x).ColumnType.FullName = "System.Boolean" Then
                        If _Grid.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(iMaxRows - 1), _Grid.Columns.View.VisibleColumns.Item(x)) = True Then
                            _ReturnValue.Append("\pard\plain\ql\intbl{\fs" & intNagy & "\cf0 Van}\cell")
                        Else
                            _ReturnValue.Append("\pard\plain\ql\intbl{\fs" & intNagy & "\cf0 Nincs}\cell")
                        End If
                    Else
                        _ReturnValue.Append("\pard\plain\ql\intbl{\fs" & intNagy & "\cf0\qr " & LTrim(RTrim(Format(_Grid.Columns.View.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(iMaxRows - 1), _Grid.Columns.View.VisibleColumns.Item(x)), "#,##0.00"))) & "}\qr\cell")
                    End If
                Next
                _ReturnValue.Append("\trowd\irow" & RowNum & "\irowband" & RowNum & "\lastrow\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
                For Li As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                    _ReturnValue.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" & Li)
                Next
            End If

            ' The closing \row ends the last row, and a plain left-aligned paragraph follows so
            ' later text is outside the table.
            _ReturnValue.Append("\row\pard\plain\ql")
        End If
        Return _ReturnValue.ToString
    End Function
End Class
