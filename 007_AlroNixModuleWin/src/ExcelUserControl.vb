' A Windows Forms user control that wraps a FarPoint spread grid (SP) and a formula bar
' (SPFormula), driven by DevExpress bar buttons and a right-click context menu. Users can load and
' save Excel or Spread XML files, trim the active sheet, toggle grid lines, set the font and back
' colour of selected cells, and print, preview or export to PDF. Toolbar and menu handlers that do
' the same job call the shared helpers SetFont, SetColor and SetGridLine, so both surfaces act
' alike. Opening a file records its path in _FileName, but saving does not change it.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports DevExpress.XtraBars
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType
Imports System.Drawing.Printing
Imports FarPoint.Win.Spread.Design
Public Class ExcelUserControl


    ''' <summary>
    ''' Holds whatever text a host assigns through ExcelInfo; nothing in this control reads it.
    ''' </summary>
    Private _ExcelInfo As String
    ''' <summary>
    ''' Path of the last file loaded through ImportXLS or the Spread XML open button; it starts
    ''' empty.
    ''' </summary>
    Private _FileName As String = ""
    ''' <summary>
    ''' Backing value for EnterMoveNextControl; it is only stored and returned here.
    ''' </summary>
    Private _EnterMoveNextControl As Boolean
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Gives hosts direct access to the inner spread so they can read or change sheets without
    ''' going through this control.
    ''' </summary>
    Public ReadOnly Property FpSpreadControl() As FpSpread
        Get
            Return SP
        End Get
    End Property


    Public ReadOnly Property FileName() As String
        Get
            Return _FileName
        End Get
    End Property

    Public Property ExcelInfo() As String
        Get
            Return _ExcelInfo
        End Get
        Set(ByVal value As String)
            _ExcelInfo = value
        End Set
    End Property

    Public Property EnterMoveNextControl() As Boolean
        Get
            Return _EnterMoveNextControl
        End Get
        Set(ByVal value As Boolean)
            _EnterMoveNextControl = value
        End Set
    End Property
    ''' <summary>
    ''' Keeps both grids as wide as the control and gives SP the height left below SPFormula, minus
    ''' a 35-pixel margin; for example, a 400-pixel control with a 25-pixel formula bar gives SP 340
    ''' pixels.
    ''' </summary>
    Private Sub ExcelUserControl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        SP.Width = Me.Width
        SPFormula.Width = Me.Width
        SP.Height = Me.Height - SPFormula.Height - 35
    End Sub


    ''' <summary>
    ''' The filter label says xls, but its pattern also accepts xlsx. _FileName is set only after
    ''' OpenExcel returns, so an exception during loading leaves the previous name in place.
    ''' </summary>
    Private Sub ImportXLS_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ImportXLS.ItemClick
        OpenFileDialog1.Filter = "Excel (*.xls) |*.xls;*.xlsx"
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            SP.OpenExcel(OpenFileDialog1.FileName)
            _FileName = OpenFileDialog1.FileName
        End If
    End Sub

    ''' <summary>
    ''' Writes the spread to the chosen path in Excel format; _FileName keeps the name of the last
    ''' opened file.
    ''' </summary>
    Private Sub ExportXLS_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ExportXLS.ItemClick
        SaveFileDialog1.Filter = "Excel (*.xls) |*.xls;*.xlsx"
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            SP.SaveExcel(SaveFileDialog1.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Makes the active column the last one, so everything to its right is discarded; with active
    ''' column index 4, the sheet is left with 5 columns.
    ''' </summary>
    Private Sub TrimColumns_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles TrimColumns.ItemClick
        SP.ActiveSheet.ColumnCount = SP.ActiveSheet.ActiveColumnIndex + 1
    End Sub

    ''' <summary>
    ''' Makes the active row the last one; with active row index 9, the sheet keeps 10 rows and
    ''' loses all rows below.
    ''' </summary>
    Private Sub TrimRows_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles TrimRows.ItemClick
        SP.ActiveSheet.RowCount = SP.ActiveSheet.ActiveRowIndex + 1
    End Sub


    ''' <summary>
    ''' Toolbar counterpart of the Show/Hide Grid menu item.
    ''' </summary>
    Private Sub BarButtonItem5_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem5.ItemClick
        SetGridLine()
    End Sub

    ''' <summary>
    ''' Loads a Spread XML file into SP, replacing its content, and then records the path.
    ''' </summary>
    Private Sub BarButtonItem6_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem6.ItemClick
        OpenFileDialog1.Filter = "Spread (*.xml) |*.xml"
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            SP.Open(OpenFileDialog1.FileName)
            _FileName = OpenFileDialog1.FileName
        End If
    End Sub

    ''' <summary>
    ''' Saves the spread in its own XML format; _FileName is not updated.
    ''' </summary>
    Private Sub BarButtonItem7_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem7.ItemClick
        SaveFileDialog1.Filter = "Spread (*.xml) |*.xml"
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            SP.Save(SaveFileDialog1.FileName, False)
        End If
    End Sub

    ''' <summary>
    ''' A new PrintInfo is built each time and replaces the sheet's settings, so options from the
    ''' preview or PDF export do not carry over. This path shows the print dialog before printing.
    ''' </summary>
    Private Sub BarButtonItem8_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem8.ItemClick
        Dim myPrintInfo As PrintInfo = New PrintInfo
        myPrintInfo.ShowGrid = False
        myPrintInfo.UseMax = True
        myPrintInfo.ShowPrintDialog = True
        SP.ActiveSheet.PrintInfo = myPrintInfo
        SP.PrintSheet(SP.ActiveSheet)
    End Sub

    Private Sub BarButtonItem9_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem9.ItemClick
        SetFont()
    End Sub

    Private Sub BarButtonItem10_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem10.ItemClick
        SetColor("CellBackColor")
    End Sub


    Private Sub FontToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles FontToolStripMenuItem.Click
        SetFont()
    End Sub
    ''' <summary>
    ''' Applies the chosen font, and the dialog colour as ForeColor, to every cell of every selected
    ''' range. The loops run from Column to Column+ColumnCount-1, so a range starting at column 2
    ''' with ColumnCount 3 visits columns 2, 3 and 4. Cancelling the dialog changes nothing.
    ''' </summary>
    Private Sub SetFont()
        FontDialog1.ShowColor = True
        If FontDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim _SelectedRanges() As Model.CellRange
            _SelectedRanges = SP.ActiveSheet.GetSelections
            For Each _CellRange As CellRange In _SelectedRanges
                For ICol As Integer = _CellRange.Column To _CellRange.Column + _CellRange.ColumnCount - 1
                    For IRow As Integer = _CellRange.Row To _CellRange.Row + _CellRange.RowCount - 1
                        Dim cell As Cell = SP.ActiveSheet.Cells(IRow, ICol)
                        cell.Font = FontDialog1.Font
                        cell.ForeColor = FontDialog1.Color
                    Next
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Chooses an action from the key string. "CellBackColor" paints the BackColor of each selected
    ''' cell, walking the ranges in the same way as SetFont. A string that matches no case shows no
    ''' dialog at all.
    ''' </summary>
    Private Sub SetColor(_Object As String)
        Dim _ColorDialog As New Windows.Forms.ColorDialog
        Select Case _Object
            Case "CellBackColor"
                If _ColorDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Dim _SelectedRanges() As Model.CellRange
                    _SelectedRanges = SP.ActiveSheet.GetSelections
                    For Each _CellRange As CellRange In _SelectedRanges
                        For ICol As Integer = _CellRange.Column To _CellRange.Column + _CellRange.ColumnCount - 1
                            For IRow As Integer = _CellRange.Row To _CellRange.Row + _CellRange.RowCount - 1
                                Dim cell As Cell = SP.ActiveSheet.Cells(IRow, ICol)
                                cell.BackColor = _ColorDialog.Color
                            Next
                        Next
                    Next
                End If
            Case "BorderColor"
                If _ColorDialog.ShowDialog = Windows.Forms.DialogResult.OK Then

                End If
        End Select
    End Sub

    ''' <summary>
    ''' Only a right click opens ContextMenuStrip1, which appears at the mouse position in screen
    ''' coordinates; other buttons are ignored.
    ''' </summary>
    Private Sub SP_CellClick(sender As Object, e As CellClickEventArgs) Handles SP.CellClick
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            Me.Cursor = New Windows.Forms.Cursor(Windows.Forms.Cursor.Current.Handle)
            ContextMenuStrip1.Show(Windows.Forms.Cursor.Position)
        End If
    End Sub


    Private Sub ShowHideGridToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ShowHideGridToolStripMenuItem.Click
        SetGridLine()
    End Sub
    ''' <summary>
    ''' Only the horizontal line type is checked: if it is None, both directions become flat light
    ''' gray; otherwise both are hidden. The vertical lines therefore always follow the horizontal
    ''' state after a toggle.
    ''' </summary>
    Private Sub SetGridLine()
        Dim _HorGridLine As GridLine
        Dim _VerGridLine As GridLine
        If SP.ActiveSheet.HorizontalGridLine.Type = GridLineType.None Then
            _HorGridLine = (New GridLine(GridLineType.Flat, Color.LightGray))
            _VerGridLine = (New GridLine(GridLineType.Flat, Color.LightGray))
        Else
            _HorGridLine = New GridLine(GridLineType.None, Color.Transparent)
            _VerGridLine = New GridLine(GridLineType.None, Color.Transparent)
        End If
        SP.ActiveSheet.HorizontalGridLine = _HorGridLine
        SP.ActiveSheet.VerticalGridLine = _VerGridLine
    End Sub

    Private Sub BackColorToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles BackColorToolStripMenuItem.Click
        SetColor("CellBackColor")
    End Sub

    Private Sub BorderToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles BorderToolStripMenuItem.Click
        ' Opens FarPoint's border editor dialog against SP, which applies borders itself.
        FarPoint.Win.Spread.Design.ExternalDialogs.BorderEditor(SP)
    End Sub

    ''' <summary>
    ''' Uses the same settings as the print button, but sets Preview instead of the print dialog, so
    ''' the sheet is shown on screen first.
    ''' </summary>
    Private Sub BarButtonItem11_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem11.ItemClick
        Dim myPrintInfo As PrintInfo = New PrintInfo
        myPrintInfo.ShowGrid = False
        myPrintInfo.UseMax = True
        myPrintInfo.Preview = True
        SP.ActiveSheet.PrintInfo = myPrintInfo
        SP.PrintSheet(SP.ActiveSheet)
    End Sub

    ''' <summary>
    ''' Opens FarPoint's cell type editor dialog against SP.
    ''' </summary>
    Private Sub CellTypeToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CellTypeToolStripMenuItem.Click
        FarPoint.Win.Spread.Design.ExternalDialogs.CellTypeEditor(SP)
    End Sub

    ''' <summary>
    ''' Exports the active sheet to a PDF, with "Munkalap" as the suggested name. Row and column
    ''' headers are hidden just for the PrintSheet call and then set visible again.
    ''' </summary>
    Private Sub BarButtonItem12_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem12.ItemClick
        Dim myPrintInfo As PrintInfo = New PrintInfo
        Dim _SaveFileDialog1 As New SaveFileDialog
        _SaveFileDialog1.Filter = "PDF (*.pdf) |*.pdf"
        _SaveFileDialog1.DefaultExt = ".pdf"
        _SaveFileDialog1.FileName = "Munkalap"
        If _SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Hide the column/row headers so that only the data is printed
            SP.ActiveSheet.ColumnHeader.Visible = False
            SP.ActiveSheet.RowHeader.Visible = False

            ' Set the output filename
            myPrintInfo.PdfFileName = _SaveFileDialog1.FileName

            ' Set PrintToPdf = True to print to a PDF file
            myPrintInfo.PrintToPdf = True

            ' Preview is turned off so that PrintSheet writes the file directly without showing
            ' anything on screen.
            myPrintInfo.Preview = False

            ' Set the PrintInfo on the sheet to use for printing
            SP.ActiveSheet.PrintInfo = myPrintInfo

            ' Call PrintSheet on the FpSpread object
            SP.PrintSheet(SP.ActiveSheet)

            ' Show the column/row headers again
            SP.ActiveSheet.ColumnHeader.Visible = True
            SP.ActiveSheet.RowHeader.Visible = True
        End If
    End Sub
End Class
