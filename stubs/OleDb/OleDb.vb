' Stand-in for System.Data.OleDb with the Excel provider (Provider=Microsoft.ACE.OLEDB.12.0), a
' Windows DLL; Mono's own OleDb types throw "not implemented". Built into the part that reads
' workbooks (007), where these source types are taken before System.Data's, so the callers'
' connection strings and "SELECT * FROM [Sheet$]" queries stay as they are. The workbook named by
' Data Source is read through ClosedXML by its content (Excel 12.0 Xml: .xlsx, whatever the file is
' called); HDR=YES (the default) makes the first used row the column names, otherwise the columns
' are F1, F2, ... Cells give Double, Date, Boolean, String or DBNull, as the provider does.
Imports System.IO
Imports System.Text.RegularExpressions
Imports ClosedXML.Excel

Namespace Global.System.Data.OleDb

    Friend Class OleDbConnection
        Implements IDisposable
        Public Property ConnectionString As String
        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Workbook Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property
        Friend Workbook As XLWorkbook
        Friend Header As Boolean = True

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Sub Open()
            Dim b As New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            Dim file As String = CStr(b("Data Source"))
            If Path.DirectorySeparatorChar <> "\"c Then file = file.Replace("\"c, Path.DirectorySeparatorChar)
            If b.ContainsKey("Extended Properties") Then Header = Not Regex.IsMatch(CStr(b("Extended Properties")), "HDR\s*=\s*NO", RegexOptions.IgnoreCase)
            Workbook = New XLWorkbook(New MemoryStream(IO.File.ReadAllBytes(file)))
        End Sub

        Public Sub Close()
            If Workbook IsNot Nothing Then Workbook.Dispose()
            Workbook = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Friend Class OleDbCommand
        Public Property Connection As OleDbConnection
        Public Property CommandText As String
        Public Property CommandTimeout As Integer = 30
        Public Property CommandType As CommandType = CommandType.Text

        ''' <summary>Reads the sheet named in "FROM [Name$]" into rows.</summary>
        Public Function ExecuteReader(Optional ByVal behavior As CommandBehavior = CommandBehavior.Default) As OleDbDataReader
            If Connection Is Nothing OrElse Connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("ExecuteReader requires an open connection.")
            Dim m As Match = Regex.Match(CommandText, "from\s*\[([^\]]*)\$\]", RegexOptions.IgnoreCase)
            Dim sheet As IXLWorksheet = Nothing
            If Not m.Success OrElse Not Connection.Workbook.TryGetWorksheet(m.Groups(1).Value, sheet) Then
                Throw New InvalidOperationException(String.Format("The workbook has no sheet for '{0}'.", CommandText))
            End If
            Dim table As New DataTable()
            Dim used As IXLRange = sheet.RangeUsed()
            If used Is Nothing Then Return New OleDbDataReader(table)
            Dim first As Integer = used.RangeAddress.FirstAddress.RowNumber
            Dim left As Integer = used.RangeAddress.FirstAddress.ColumnNumber
            For c As Integer = left To used.RangeAddress.LastAddress.ColumnNumber
                Dim name As String = "F" & (c - left + 1)
                If Connection.Header AndAlso sheet.Cell(first, c).GetFormattedString().Trim() <> "" Then name = sheet.Cell(first, c).GetFormattedString().Trim()
                If table.Columns.Contains(name) Then name = "F" & (c - left + 1)
                table.Columns.Add(name, GetType(Object))
            Next
            For r As Integer = If(Connection.Header, first + 1, first) To used.RangeAddress.LastAddress.RowNumber
                Dim row As DataRow = table.NewRow()
                For c As Integer = 0 To table.Columns.Count - 1
                    Dim v As XLCellValue = sheet.Cell(r, left + c).Value
                    row(c) = If(v.IsBlank, DBNull.Value, If(v.IsNumber, CObj(v.GetNumber()), If(v.IsDateTime, CObj(v.GetDateTime()), If(v.IsBoolean, CObj(v.GetBoolean()), CObj(sheet.Cell(r, left + c).GetFormattedString())))))
                Next
                table.Rows.Add(row)
            Next
            Return New OleDbDataReader(table)
        End Function
    End Class

    ''' <summary>Forward-only reading of the rows; a column by position or by header text.</summary>
    Friend Class OleDbDataReader
        Private ReadOnly table As DataTable
        Private position As Integer = -1

        Friend Sub New(ByVal table As DataTable)
            Me.table = table
        End Sub

        Public Function Read() As Boolean
            position += 1
            Return position < table.Rows.Count
        End Function

        Default Public ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return table.Rows(position)(ordinal)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return table.Rows(position)(name)
            End Get
        End Property

        Public Sub Close()
            position = table.Rows.Count
        End Sub
    End Class

End Namespace
