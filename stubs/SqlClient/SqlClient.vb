' Stand-in for System.Data.SqlClient (SQL Server), which this machine has no server for: the
' imports from the predecessor's databases (006 BaseImport, 007 SQLImportsVC and XLSImportsVC) read
' them from MariaDB instead. Built into the parts whose files call it (006, 007), where these source
' types are taken before System.Data's, so the callers' connection strings and SQL stay as they are.
' A connection is a MySqlConnector connection with the Data Source ("host[,port]"), User ID,
' Password and Initial Catalog of the SQL Server connection string; a Data Source listed in
' $ALRONIX_SQLCLIENT_SERVERS ("address=address" pairs, space separated, e.g.
' "192.168.1.143,1777=127.0.0.1") is taken as the address it names. Each statement is rewritten
' from SQL Server's dialect into MariaDB's for the constructs the callers' SQL holds: Alias=expression
' select items, isnull, convert(varchar(n), x[, 111]), string concatenation with +, db..table and
' db.dbo.table. A reader holds the rows of its result, read at once.
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports MySqlConnector

Namespace Global.System.Data.SqlClient

    Friend Class SqlConnection
        Implements IDisposable
        Public Property ConnectionString As String
        Friend ReadOnly Inner As New MySqlConnection()

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Dim b As New DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            ' Only the keys Data Source and User ID are read here, and both must be present.
            ' DbConnectionStringBuilder knows no synonyms, so a string naming the server as Server
            ' or Address, or one using Integrated Security without User ID, throws in this stub,
            ' whereas SqlClient accepts all of these.
            Dim server As String = CStr(b("Data Source")).Trim()
            For Each pair As String In If(Environment.GetEnvironmentVariable("ALRONIX_SQLCLIENT_SERVERS"), "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim at As Integer = pair.IndexOf("="c)
                If at > 0 AndAlso String.Equals(pair.Substring(0, at), server, StringComparison.OrdinalIgnoreCase) Then server = pair.Substring(at + 1)
            Next
            Dim m As New MySqlConnectionStringBuilder With {.Server = server.Split(","c)(0).Trim(), .UserID = CStr(b("User ID")), .Password = If(b.ContainsKey("Password"), CStr(b("Password")), "")}
            If server.Contains(",") Then m.Port = CUInt(server.Split(","c)(1).Trim())
            If b.ContainsKey("Initial Catalog") Then m.Database = CStr(b("Initial Catalog"))
            If b.ContainsKey("Pooling") Then m.Pooling = CBool(b("Pooling"))
            Inner.ConnectionString = m.ConnectionString
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Friend Class SqlCommand
        Implements IDisposable
        Private ReadOnly Inner As New MySqlCommand()
        Public Property Connection As SqlConnection
        Public Property CommandText As String
        Public Property CommandTimeout As Integer = 30
        Public Property CommandType As CommandType = CommandType.Text

        Public Sub New()
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As SqlConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        ''' <summary>
        ''' The collection is MySqlConnector's, not SqlParameterCollection, so only the members the
        ''' two share, such as AddWithValue, work for the callers unchanged.
        ''' </summary>
        Public ReadOnly Property Parameters As MySqlParameterCollection
            Get
                Return Inner.Parameters
            End Get
        End Property

        Private Function Prepared() As MySqlCommand
            Inner.Connection = Connection.Inner
            Inner.CommandText = SqlDialect.ToMariaDB(CommandText)
            Inner.CommandTimeout = CommandTimeout
            Inner.CommandType = CommandType
            Return Inner
        End Function

        ''' <summary>The rows of the result, read at once, so the connection is free again.</summary>
        Public Function ExecuteReader(Optional ByVal behavior As CommandBehavior = CommandBehavior.Default) As SqlDataReader
            Dim table As New DataTable()
            ' The behavior goes to the MariaDB reader, which is disposed before this returns. With
            ' CommandBehavior.CloseConnection the connection therefore closes here, not when the
            ' returned reader is closed as it would with SqlClient.
            Using r As MySqlDataReader = Prepared().ExecuteReader(behavior)
                For i As Integer = 0 To r.FieldCount - 1
                    ' A repeated column name gets its ordinal appended, so two columns named Total
                    ' at ordinals 1 and 4 read as Total and Total4. SqlDataReader keeps both names
                    ' as they are and finds the first one by name.
                    table.Columns.Add(If(table.Columns.Contains(r.GetName(i)), r.GetName(i) & i, r.GetName(i)), r.GetFieldType(i))
                Next
                Dim values(r.FieldCount - 1) As Object
                While r.Read()
                    r.GetValues(values)
                    table.Rows.Add(values)
                End While
            End Using
            Return New SqlDataReader(table)
        End Function

        Public Function ExecuteScalar() As Object
            Return Prepared().ExecuteScalar()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    ''' <summary>The rows of a result, read through a DataTableReader (which is sealed).</summary>
    Friend Class SqlDataReader
        Inherits DbDataReader
        Private ReadOnly r As DataTableReader

        Friend Sub New(ByVal table As DataTable)
            r = table.CreateDataReader()
        End Sub

        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return r(ordinal)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return r(name)
            End Get
        End Property
        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return r.Depth
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return r.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return r.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return r.IsClosed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return r.RecordsAffected
            End Get
        End Property
        Public Overrides Function Read() As Boolean
            Return r.Read()
        End Function
        Public Overrides Function NextResult() As Boolean
            Return r.NextResult()
        End Function
        Public Overrides Sub Close()
            r.Close()
        End Sub
        Public Overrides Function GetSchemaTable() As DataTable
            Return r.GetSchemaTable()
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return r.GetEnumerator()
        End Function
        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return r.GetName(ordinal)
        End Function
        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return r.GetOrdinal(name)
        End Function
        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return r.GetDataTypeName(ordinal)
        End Function
        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return r.GetFieldType(ordinal)
        End Function
        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Return r.GetValue(ordinal)
        End Function
        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Return r.GetValues(values)
        End Function
        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return r.IsDBNull(ordinal)
        End Function
        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return r.GetBoolean(ordinal)
        End Function
        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return r.GetByte(ordinal)
        End Function
        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return r.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return r.GetChar(ordinal)
        End Function
        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return r.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
            Return r.GetDateTime(ordinal)
        End Function
        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return r.GetDecimal(ordinal)
        End Function
        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return r.GetDouble(ordinal)
        End Function
        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return r.GetFloat(ordinal)
        End Function
        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return r.GetGuid(ordinal)
        End Function
        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return r.GetInt16(ordinal)
        End Function
        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return r.GetInt32(ordinal)
        End Function
        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return r.GetInt64(ordinal)
        End Function
        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return r.GetString(ordinal)
        End Function
    End Class

    ''' <summary>SQL Server's statements as MariaDB reads them (only the constructs the callers' SQL holds).</summary>
    Friend Module SqlDialect
        Private ReadOnly Tokens As New Regex("'(?:[^']|'')*'|[\w@#]+(?:\.(?:\*|[\w@#]*))*|<=|>=|<>|!=|\S", RegexOptions.Compiled)

        ' Words that a group may follow without being a function's arguments.
        Private ReadOnly Keywords As New HashSet(Of String)({"select", "from", "join", "on", "in", "where", "and", "or", "not", "when", "then", "else", "exists", "as", "by", "having", "union", "all"}, StringComparer.OrdinalIgnoreCase)

        Public Function ToMariaDB(ByVal sql As String) As String
            Dim list As New List(Of Object)
            Nest(Tokens.Matches(sql).Cast(Of Match)().Select(Function(m) m.Value).GetEnumerator(), list)
            Return Render(list)
        End Function

        ''' <summary>Tokens into a list, each parenthesized group as a nested list.</summary>
        Private Sub Nest(ByVal tokens As IEnumerator(Of String), ByVal into As List(Of Object))
            While tokens.MoveNext()
                If tokens.Current = ")" Then Return
                If tokens.Current = "(" Then
                    Dim group As New List(Of Object)
                    Nest(tokens, group)
                    into.Add(group)
                Else
                    into.Add(tokens.Current)
                End If
            End While
        End Sub

        Private Function Args(ByVal group As List(Of Object)) As List(Of List(Of Object))
            Dim result As New List(Of List(Of Object)) From {New List(Of Object)}
            For Each item As Object In group
                If ",".Equals(item) Then result.Add(New List(Of Object)) Else result.Last().Add(item)
            Next
            Return result
        End Function

        Private Function Render(ByVal items As List(Of Object)) As String
            ' Units: a token, a call with its arguments or a group; True marks a string value.
            Dim units As New List(Of KeyValuePair(Of String, Boolean))
            Dim i As Integer = 0
            While i < items.Count
                Dim token As String = TryCast(items(i), String)
                Dim group As List(Of Object) = If(i + 1 < items.Count, TryCast(items(i + 1), List(Of Object)), Nothing)
                If token Is Nothing Then
                    units.Add(New KeyValuePair(Of String, Boolean)("(" & Render(CType(items(i), List(Of Object))) & ")", False))
                ElseIf group IsNot Nothing AndAlso Regex.IsMatch(token, "^\w+$") AndAlso Not Keywords.Contains(token) Then
                    Dim a As List(Of List(Of Object)) = Args(group)
                    If token.Equals("convert", StringComparison.OrdinalIgnoreCase) AndAlso a.Count >= 2 AndAlso a(0).Count = 2 AndAlso "varchar".Equals(CStr(a(0)(0)).ToLowerInvariant()) Then
                        Dim size As String = Render(CType(a(0)(1), List(Of Object)))
                        If a.Count = 3 AndAlso Render(a(2)) = "111" Then
                            units.Add(New KeyValuePair(Of String, Boolean)(String.Format("left(date_format({0}, '%Y/%m/%d'), {1})", Render(a(1)), size), True))
                        Else
                            units.Add(New KeyValuePair(Of String, Boolean)(String.Format("cast({0} as char({1}))", Render(a(1)), size), True))
                        End If
                    Else
                        units.Add(New KeyValuePair(Of String, Boolean)(If(token.Equals("isnull", StringComparison.OrdinalIgnoreCase), "ifnull", token) & "(" & Render(group) & ")", False))
                    End If
                    i += 1
                Else
                    units.Add(New KeyValuePair(Of String, Boolean)(Regex.Replace(token, "\.(dbo)?\.", ".", RegexOptions.IgnoreCase), token.StartsWith("'")))
                End If
                i += 1
            End While
            ' a + b + c, where one part is a string: concat(a, b, c).
            For j As Integer = units.Count - 2 To 1 Step -1
                If units(j).Key <> "+" Then Continue For
                Dim first As Integer = j - 1
                While first >= 2 AndAlso units(first - 1).Key = "+"
                    first -= 2
                End While
                Dim parts As New List(Of KeyValuePair(Of String, Boolean))
                For k As Integer = first To j + 1 Step 2
                    parts.Add(units(k))
                Next
                If parts.Any(Function(p) p.Value) Then
                    units.RemoveRange(first, j + 2 - first)
                    units.Insert(first, New KeyValuePair(Of String, Boolean)("concat(" & String.Join(", ", parts.Select(Function(p) p.Key)) & ")", True))
                End If
                j = first
            Next
            ' select Alias=expression, ...: select expression as Alias, ...
            Dim words As List(Of String) = units.Select(Function(u) u.Key).ToList()
            Dim inSelect As Boolean = False
            Dim name As String = Nothing
            Dim output As New List(Of String)
            For j As Integer = 0 To words.Count
                Dim w As String = If(j < words.Count, words(j), Nothing)
                Dim ends As Boolean = w Is Nothing OrElse w = "," OrElse w.Equals("from", StringComparison.OrdinalIgnoreCase)
                If inSelect AndAlso ends AndAlso name IsNot Nothing Then
                    output.Add("as " & name)
                    name = Nothing
                End If
                If w Is Nothing Then Exit For
                If inSelect AndAlso w.Equals("from", StringComparison.OrdinalIgnoreCase) Then inSelect = False
                Dim starts As Boolean = j > 0 AndAlso (words(j - 1) = "," OrElse words(j - 1).Equals("select", StringComparison.OrdinalIgnoreCase))
                If inSelect AndAlso starts AndAlso j + 1 < words.Count AndAlso words(j + 1) = "=" AndAlso Regex.IsMatch(w, "^\w+$") Then
                    name = w
                    j += 1
                    Continue For
                End If
                If w.Equals("select", StringComparison.OrdinalIgnoreCase) Then inSelect = True
                output.Add(w)
            Next
            Return String.Join(" ", output)
        End Function
    End Module

End Namespace
