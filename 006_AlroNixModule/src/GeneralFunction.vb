' Holds shared application-wide state and helper routines. Public globals carry the connection,
' caption, dashboard and company details. A profile selector fills the SQL globals and builds a
' connection string. Alongside it sit string, number-to-text and date helpers, plus a
' recalculation of transferred stock quantities. GetConnectionGLOBAL reads GLOBAL_Company and
' writes the GLOBAL_SQL fields, GLOBAL_Company_Info and GLOBAL_Plattform, so it has to run before
' code that branches on GLOBAL_SQLType, such as CheckInventoryTransferStorageInRows.
' GetHUNumberToText cuts a number into three-digit groups and turns each group into Hungarian
' words through Change3Value.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.BaseImpl
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Windows.Forms
Imports DevExpress.Xpo.DB
Imports System.Globalization
Imports System.Linq
Public Module GeneralFunction
    Public GLOBAL_CustomersFrom_Oid As String
    Public GLOBAL_CustomersFrom_String As String = ""
    Public GLOBAL_PreviewName As String = ""
    Public GLOBAL_PrevievFilter As String = ""
    Public GLOBAL_ConnectionString As String
    Public GLOBAL_ApplicationStartupPath As String = ""
    Public GLOBAL_ApplicationStartupPath_Mail As String = ""
    Public GLOBAL_HAS_EXPLICIT_TRANSACTION As Boolean = False
    ''' <summary>
    ''' Two-letter country codes that this module treats as EU member states.
    ''' </summary>
    Public GLOBAL_EUMemberStates() As String = {"AT", "BE", "BG", "CY", "CZ", "DK", "UK", "EE", "FI", "FR", "GR", "GB", "NL", "IE", "PL", "LV", "LT", "LU", "HU", "MT", "DE", "IT", "PT", "RO", "ES", "SE", "SK", "SI"}
    Public GLOBAL_HAS_Audit As Boolean = True
    Public GLOBAL_MainModuleVersion As String = ""
    Public GLOBAL_WINFormCaption As String
    Public GLOBAL_WEBFormCaption As String
    ''' <summary>
    ''' GLOBAL_SQLServer, GLOBAL_SQLUser, GLOBAL_SQLDatabase, GLOBAL_SQLPassword and GLOBAL_SQLType
    ''' are overwritten by GetConnectionGLOBAL for the chosen profile. GLOBAL_SQLType also picks the
    ''' SQL dialect of the raw update in CheckInventoryTransferStorageInRows.
    ''' </summary>
    Public GLOBAL_SQLServer As String = ""
    Public GLOBAL_SQLUser As String = ""
    Public GLOBAL_SQLDatabase As String = ""
    Public GLOBAL_SQLPassword As String = ""
    Public GLOBAL_SQLType As eSQLType
    ''' <summary>
    ''' Profile key read by GetConnectionGLOBAL. It is upper-cased before matching, so letter case
    ''' in the configured value does not matter.
    ''' </summary>
    Public GLOBAL_Company As String = ""
    Public GLOBAL_Plattform As String = ""
    ''' <summary>
    ''' Display text describing the selected profile, set together with the connection details by
    ''' GetConnectionGLOBAL.
    ''' </summary>
    Public GLOBAL_Company_Info As String = ""
    Public GLOBAL_ActivityID As String = ""
    Public GLOBAL_DASHBOARD_XML_DashboardXmlFile As String = ""
    Public GLOBAL_DASHBOARD_XML_ServerName As String = ""
    Public GLOBAL_DASHBOARD_XML_UserName As String = ""
    Public GLOBAL_DASHBOARD_XML_DatabaseName As String = ""
    Public GLOBAL_DASHBOARD_XML_Password As String = ""
    Public GLOBAL_DASHBOARD_XML_SQLType As String = ""
    Public GLOBAL_ListViewReset As Boolean = False
    ' The task whose row lists were opened, per object space: a row's form opened from those lists
    ' shares their object space, so each window and each user reads its own task.
    Public GLOBAL_RegistryTask_Current_Oid As New System.Collections.Concurrent.ConcurrentDictionary(Of IObjectSpace, Guid)
    ''' <summary>
    ''' Selects a connection profile from GLOBAL_Company and stores its user, password, SQL type,
    ''' server, database, info text and platform label in the module globals. It then returns an XPO
    ''' connection string built from those same globals. Because the globals are written as a side
    ''' effect, callers may read GLOBAL_SQLType and the other fields after this call even if they
    ''' ignore the returned string.
    ''' </summary>
    Public Function GetConnectionGLOBAL() As String
        Dim Result As String = ""
        ' Matching is exact on the upper-cased key, and the first Case that lists it wins. A key
        ' that matches no Case returns an empty string and leaves every global as it was before
        ' the call.
        Select Case UCase(AlroNix.Module.GeneralFunction.GLOBAL_Company)
            Case "FR (MICROSERVER2008)"

                AlroNix.Module.GeneralFunction.GLOBAL_SQLUser = "root"
                ' Each profile reads its password from its own appSettings key. If that key is
                ' missing, ConfigurationManager.AppSettings yields Nothing, and the password
                ' global is set to Nothing.
                AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword = System.Configuration.ConfigurationManager.AppSettings("SQLPassword FR (MICROSERVER2008)")
                AlroNix.Module.GeneralFunction.GLOBAL_SQLType = AlroNix.Module.eSQLType.MySQL
                AlroNix.Module.GeneralFunction.GLOBAL_SQLServer = "db1.example"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase = "custdb1"
                AlroNix.Module.GeneralFunction.GLOBAL_Company_Info = "Béta Kft : db1.example, CUSTDB1"
                AlroNix.Module.GeneralFunction.GLOBAL_Plattform = "MySQL"
                ' The MySQL profiles build their string with MySqlConnectionProvider, and the MS
                ' SQL profiles use MSSqlConnectionProvider. In both cases the four arguments come
                ' from the globals assigned just above, so the order of these assignments matters.
                Result = DevExpress.Xpo.DB.MySqlConnectionProvider.GetConnectionString(AlroNix.Module.GeneralFunction.GLOBAL_SQLServer, AlroNix.Module.GeneralFunction.GLOBAL_SQLUser, AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword, AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase)


            ' Several spellings of the same key are listed in one Case, so for example "MC LOCAL"
            ' and "mc (local)" select the same profile.
            Case "MC LOCAL", "MC (LOCAL)"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLUser = "sa"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword = System.Configuration.ConfigurationManager.AppSettings("SQLPassword MC LOCAL")
                AlroNix.Module.GeneralFunction.GLOBAL_SQLType = AlroNix.Module.eSQLType.MSSQL
                AlroNix.Module.GeneralFunction.GLOBAL_SQLServer = "devpc.example\SQLExpress"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase = "MC"
                AlroNix.Module.GeneralFunction.GLOBAL_Company_Info = "Alfa Kft. TESZT adatbázis : devpc.example\SQLExpress, MC"
                AlroNix.Module.GeneralFunction.GLOBAL_Plattform = "MS SQL"
                Result = DevExpress.Xpo.DB.MSSqlConnectionProvider.GetConnectionString(AlroNix.Module.GeneralFunction.GLOBAL_SQLServer, AlroNix.Module.GeneralFunction.GLOBAL_SQLUser, AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword, AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase)

            Case "MC OFFICE TEST"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLUser = "sa"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword = System.Configuration.ConfigurationManager.AppSettings("SQLPassword MC OFFICE TEST")
                AlroNix.Module.GeneralFunction.GLOBAL_SQLType = AlroNix.Module.eSQLType.MSSQL
                AlroNix.Module.GeneralFunction.GLOBAL_SQLServer = "192.168.6.9"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase = "ALRONIX_TEST"
                AlroNix.Module.GeneralFunction.GLOBAL_Company_Info = "Alfa Kft. TESZT adatbázis : 192.168.6.9, ALRONIX_TEST"
                AlroNix.Module.GeneralFunction.GLOBAL_Plattform = "MS SQL"
                Result = DevExpress.Xpo.DB.MSSqlConnectionProvider.GetConnectionString(AlroNix.Module.GeneralFunction.GLOBAL_SQLServer, AlroNix.Module.GeneralFunction.GLOBAL_SQLUser, AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword, AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase)


            Case "MC REMOTE", "MC (REMOTE)", "MC"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLUser = "sa"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword = System.Configuration.ConfigurationManager.AppSettings("SQLPassword MC REMOTE")
                AlroNix.Module.GeneralFunction.GLOBAL_SQLType = AlroNix.Module.eSQLType.MSSQL
                AlroNix.Module.GeneralFunction.GLOBAL_SQLServer = "203.0.113.14"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase = "AlroNix"
                AlroNix.Module.GeneralFunction.GLOBAL_Company_Info = "Alfa Kft. adatbázis : 203.0.113.14, MC"
                AlroNix.Module.GeneralFunction.GLOBAL_Plattform = "MS SQL"
                Result = DevExpress.Xpo.DB.MSSqlConnectionProvider.GetConnectionString(AlroNix.Module.GeneralFunction.GLOBAL_SQLServer, AlroNix.Module.GeneralFunction.GLOBAL_SQLUser, AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword, AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase)

            Case "SISTEST (LOCAL)", "SISTEST LOCAL"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLUser = "sa"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword = System.Configuration.ConfigurationManager.AppSettings("SQLPassword SISTEST (LOCAL)")
                AlroNix.Module.GeneralFunction.GLOBAL_SQLType = AlroNix.Module.eSQLType.MSSQL
                AlroNix.Module.GeneralFunction.GLOBAL_SQLServer = "devpc.example\SQLExpress"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase = "SISTEST"
                AlroNix.Module.GeneralFunction.GLOBAL_Company_Info = "TESZT adatbázis : devpc.example\SQLExpress, SISTEST"
                AlroNix.Module.GeneralFunction.GLOBAL_Plattform = "MS SQL"
                Result = DevExpress.Xpo.DB.MSSqlConnectionProvider.GetConnectionString(AlroNix.Module.GeneralFunction.GLOBAL_SQLServer, AlroNix.Module.GeneralFunction.GLOBAL_SQLUser, AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword, AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase)

            Case "PH (REMOTE)", "PH REMOTE", "PH"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLUser = "appuser"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword = System.Configuration.ConfigurationManager.AppSettings("SQLPassword PH (REMOTE)")
                AlroNix.Module.GeneralFunction.GLOBAL_SQLType = AlroNix.Module.eSQLType.MSSQL
                AlroNix.Module.GeneralFunction.GLOBAL_SQLServer = "office.example "
                AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase = "AlroNix"

                AlroNix.Module.GeneralFunction.GLOBAL_Company_Info = "Gamma Kft : office.example, AlroNix"
                AlroNix.Module.GeneralFunction.GLOBAL_Plattform = "MS SQL"
                Result = DevExpress.Xpo.DB.MSSqlConnectionProvider.GetConnectionString(AlroNix.Module.GeneralFunction.GLOBAL_SQLServer, AlroNix.Module.GeneralFunction.GLOBAL_SQLUser, AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword, AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase)

            Case "SISTEST"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLUser = "sa"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword = System.Configuration.ConfigurationManager.AppSettings("SQLPassword SISTEST")
                AlroNix.Module.GeneralFunction.GLOBAL_SQLType = AlroNix.Module.eSQLType.MSSQL
                AlroNix.Module.GeneralFunction.GLOBAL_SQLServer = "datacenter.example\SIS"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase = "SISTEST"
                AlroNix.Module.GeneralFunction.GLOBAL_Company_Info = "SISTEST adatbázis : datacenter.example\SIS, SISTEST"
                AlroNix.Module.GeneralFunction.GLOBAL_Plattform = "MS SQL"
                Result = DevExpress.Xpo.DB.MSSqlConnectionProvider.GetConnectionString(AlroNix.Module.GeneralFunction.GLOBAL_SQLServer, AlroNix.Module.GeneralFunction.GLOBAL_SQLUser, AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword, AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase)

            Case "BRIMEZO (LOCAL)", "BRIMEZO LOCAL"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLUser = "root"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword = System.Configuration.ConfigurationManager.AppSettings("SQLPassword BRIMEZO (LOCAL)")
                AlroNix.Module.GeneralFunction.GLOBAL_SQLType = AlroNix.Module.eSQLType.MySQL
                AlroNix.Module.GeneralFunction.GLOBAL_SQLServer = "server2.example"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase = "custdb1"
                AlroNix.Module.GeneralFunction.GLOBAL_Company_Info = "Béta Kft : server2.example, CUSTDB1"
                AlroNix.Module.GeneralFunction.GLOBAL_Plattform = "MySQL"
                Result = DevExpress.Xpo.DB.MySqlConnectionProvider.GetConnectionString(AlroNix.Module.GeneralFunction.GLOBAL_SQLServer, AlroNix.Module.GeneralFunction.GLOBAL_SQLUser, AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword, AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase)

            ' The bare key "FR" lands in this profile, not in the "FR (MICROSERVER2008)" or "FR
            ' DB01" profiles, because only exact matches count.
            Case "BRIMEZO (REMOTE)", "BRIMEZO REMOTE", "FR"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLUser = "root"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword = System.Configuration.ConfigurationManager.AppSettings("SQLPassword BRIMEZO (REMOTE)")
                AlroNix.Module.GeneralFunction.GLOBAL_SQLType = AlroNix.Module.eSQLType.MySQL
                AlroNix.Module.GeneralFunction.GLOBAL_SQLServer = "203.0.113.109"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase = "custdb1"
                AlroNix.Module.GeneralFunction.GLOBAL_Company_Info = "Béta Kft : 203.0.113.109, CUSTDB1"
                AlroNix.Module.GeneralFunction.GLOBAL_Plattform = "MySQL"
                Result = DevExpress.Xpo.DB.MySqlConnectionProvider.GetConnectionString(AlroNix.Module.GeneralFunction.GLOBAL_SQLServer, AlroNix.Module.GeneralFunction.GLOBAL_SQLUser, AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword, AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase)


            Case "JALVINIA (REMOTE)", "ELTEREN REMOTE", "BI"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLUser = "root"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword = System.Configuration.ConfigurationManager.AppSettings("SQLPassword JALVINIA (REMOTE)")
                AlroNix.Module.GeneralFunction.GLOBAL_SQLType = AlroNix.Module.eSQLType.MySQL
                AlroNix.Module.GeneralFunction.GLOBAL_SQLServer = "203.0.113.109"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase = "custdb2"
                AlroNix.Module.GeneralFunction.GLOBAL_Company_Info = "Delta Kft : 203.0.113.109, CUSTDB2"
                AlroNix.Module.GeneralFunction.GLOBAL_Plattform = "MySQL"
                Result = DevExpress.Xpo.DB.MySqlConnectionProvider.GetConnectionString(AlroNix.Module.GeneralFunction.GLOBAL_SQLServer, AlroNix.Module.GeneralFunction.GLOBAL_SQLUser, AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword, AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase)

            Case "FR DB01"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLUser = "root"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword = System.Configuration.ConfigurationManager.AppSettings("SQLPassword FR DB01")
                AlroNix.Module.GeneralFunction.GLOBAL_SQLType = AlroNix.Module.eSQLType.MySQL
                AlroNix.Module.GeneralFunction.GLOBAL_SQLServer = "203.0.113.109"
                AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase = "db01"
                AlroNix.Module.GeneralFunction.GLOBAL_Company_Info = "Béta Kft : 203.0.113.109, db01"
                AlroNix.Module.GeneralFunction.GLOBAL_Plattform = "MySQL"
                Result = DevExpress.Xpo.DB.MySqlConnectionProvider.GetConnectionString(AlroNix.Module.GeneralFunction.GLOBAL_SQLServer, AlroNix.Module.GeneralFunction.GLOBAL_SQLUser, AlroNix.Module.GeneralFunction.GLOBAL_SQLPassword, AlroNix.Module.GeneralFunction.GLOBAL_SQLDatabase)

        End Select
        ' Result stays empty when no Case matched.
        Return Result
    End Function

    ''' <summary>
    ''' Names the side on which AlignStr places its padding.
    ''' </summary>
    Enum eDirection
        Left
        Right
    End Enum
    ''' <summary>
    ''' Pads or truncates s to MaxLen characters. With Left, the padding goes before the text, so
    ''' AlignStr("42", Left, "0", 5) returns "00042". With Right, it goes after the text, so the
    ''' same call returns "42000".
    ''' </summary>
    Public Function AlignStr(ByVal s As String, ByVal Direction As eDirection,
    ByVal AlignChar As String, ByVal MaxLen As Integer) As String
        Dim lr As Long
        Dim lidx As Long
        Dim padding As String = ""
        Dim padded As String = ""

        ' An empty fill string would add nothing per step, so it falls back to a space.
        If AlignChar = "" Then AlignChar = " "
        ' One copy of AlignChar is added per missing character. A fill string longer than one
        ' character therefore makes the result longer than MaxLen.
        If MaxLen > Len(s) Then
            lr = MaxLen - Len(s)
            For lidx = 1 To lr
                padding += AlignChar
            Next
            Select Case Direction
                Case eDirection.Left
                    padded = padding & s
                Case eDirection.Right
                    padded = s & padding
            End Select
            Return padded
        Else
            ' When s is already MaxLen long or longer, it is cut to its first MaxLen characters,
            ' so AlignStr("abcdef", Right, " ", 3) returns "abc".
            Return Mid$(s, 1, MaxLen)
        End If
    End Function
    ''' <summary>
    ''' Asks the database for its current time by evaluating the Now function through the session
    ''' against the XPObjectType class. If anything throws, including a missing connection, it
    ''' returns the local machine time instead.
    ''' </summary>
    Public Function GetSQLTime(session As Session) As DateTime
        Try
            Dim sqlTextStringFunction As CriteriaOperator = New FunctionOperator(FunctionOperatorType.Now)
            Return CDate(session.Evaluate(Of XPObjectType)(sqlTextStringFunction, Nothing))
        Catch
            Return Now
        End Try
    End Function
    ''' <summary>
    ''' Turns a three-character digit group into upper-case Hungarian words, reading hundreds from
    ''' position 1, tens from position 2 and units from position 3. Units are resolved first because
    ''' the tens word depends on them. A "0" in any position contributes nothing, so "000" returns
    ''' an empty string, and callers rely on that to skip a whole group. Slots 1 to 3 of res are
    ''' used, and a slot left unset by a non-digit character concatenates as an empty string.
    ''' </summary>
    Function Change3Value(s As String) As String
        Dim res(4) As String
        Select Case Mid(s, 3, 1)
            Case "0"
                res(3) = ""
            Case "1"
                res(3) = "egy"
            Case "2"
                res(3) = "kettő"
            Case "3"
                res(3) = "három"
            Case "4"
                res(3) = "négy"
            Case "5"
                res(3) = "öt"
            Case "6"
                res(3) = "hat"
            Case "7"
                res(3) = "hét"
            Case "8"
                res(3) = "nyolc"
            Case "9"
                res(3) = "kilenc"
        End Select
        Select Case Mid(s, 2, 1)
            Case "0"
                res(2) = ""
            Case "1"
                ' For tens of one or two, a standalone word is used when the units are zero
                ' ("tíz", "húsz"), and a joining prefix is used otherwise. So "015" gives
                ' "TIZENÖT" and "020" gives "HÚSZ".
                If res(3) = "" Then
                    res(2) = "tíz"
                Else
                    res(2) = "tizen"
                End If
            Case "2"
                If res(3) = "" Then
                    res(2) = "húsz"
                Else
                    res(2) = "huszon"
                End If
            Case "3"
                res(2) = "harminc"
            Case "4"
                res(2) = "negyven"
            Case "5"
                res(2) = "ötven"
            Case "6"
                res(2) = "hatvan"
            Case "7"
                res(2) = "hetven"
            Case "8"
                res(2) = "nyolcvan"
            Case "9"
                res(2) = "kilencven"
        End Select
        Select Case Mid(s, 1, 1)
            Case "0"
                res(1) = ""
            Case "1"
                res(1) = "száz"
            Case "2"
                res(1) = "kettőszáz"
            Case "3"
                res(1) = "háromszáz"
            Case "4"
                res(1) = "négyszáz"
            Case "5"
                res(1) = "ötszáz"
            Case "6"
                res(1) = "hatszáz"
            Case "7"
                res(1) = "hétszáz"
            Case "8"
                res(1) = "nyolcszáz"
            Case "9"
                res(1) = "kilencszáz"
        End Select
        Return UCase(res(1) & res(2) & res(3))
    End Function
    ''' <summary>
    ''' Writes an amount out in Hungarian words for the integer part, followed by the fraction as
    ''' "n0/100". The sign is dropped. The fixed twelve-digit layout covers values below one
    ''' thousand billion. For 1234.56, the formatted text is "000000001234.6", and the result is
    ''' "EGYEZER KETTŐSZÁZHARMINCNÉGY 60/100".
    ''' </summary>
    Public Function GetHUNumberToText(l As Double) As String
        Dim s As String
        Dim d As String
        Dim pr As String = ""
        ' The value is rounded to cents away from zero before formatting, and the absolute value
        ' removes any minus sign.
        l = Math.Round(Math.Abs(l), 2, MidpointRounding.AwayFromZero)
        ' The format gives twelve integer digits, a decimal separator and a single decimal digit,
        ' 14 characters in all. Only the tenths digit survives, which is why the hundredths are
        ' always written as zero further down.
        s = Format(l, "000000000000.0")
        ' Positions 1–3, 4–7 and 7–9 hold the billions, millions and thousands groups. Each group
        ' is added with its scale word only when Change3Value returns non-empty text, so 5000000
        ' yields "ÖTMILLIÓ" with no empty thousands part.
        d = Mid(s, 1, 3)
        d = Change3Value(d)
        If d <> "" Then
            pr = pr & d & "milliárd "
        Else
            pr = pr & ""
        End If
        d = Mid(s, 4, 3)
        d = Change3Value(d)
        If d <> "" Then
            pr = pr & d & "millió "
        Else
            pr = pr & ""
        End If
        d = Mid(s, 7, 3)
        d = Change3Value(d)
        If d <> "" Then
            pr = pr & d & "ezer "
        Else
            pr = pr & ""
        End If
        ' Positions 10–12 are the units group. It is appended without a scale word, even when it
        ' converts to an empty string.
        d = Mid(s, 10, 3)
        d = Change3Value(d)
        pr = pr & d
        ' Position 14 is the single decimal digit after the separator. For zero input, the groups
        ' are all empty, and the result is " 00/100".
        d = Mid(s, 14, 1)
        pr = pr & " " & d & "0/100"
        ' The scale words were appended in lower case, so the final upper-casing makes the whole
        ' text uniform.
        Return UCase(pr)
    End Function
    ''' <summary>
    ''' For a date in year 9999, the next-year date cannot be built, and the DateTime constructor
    ''' throws.
    ''' </summary>
    Function LastDayOfYear(ByVal d As DateTime) As DateTime
        ' Create the first day of the next year
        Dim d2 As New DateTime(d.Year + 1, 1, 1)
        ' Subtract one day to get the last day of the year
        Return (d2.AddDays(-1))
    End Function


    Function FirstDayOfYear(ByVal y As DateTime) As DateTime
        Return New DateTime(y.Year, 1, 1)
    End Function
    ''' <summary>
    ''' Copies the name one character at a time, replacing /, ', :, comma, &gt; and &lt; with an
    ''' underscore and keeping every other character. So "a/b:c" becomes "a_b_c", and a Nothing or
    ''' empty name returns an empty string.
    ''' </summary>
    Function CorrectFileName(_FileName As String) As String
        Dim sn As String
        Dim s As String = ""
        Dim i As Long = 0
        Dim n As Integer = Len(_FileName)
        For i = 1 To n
            sn = Mid(_FileName, i, 1)
            If sn = "/" Then sn = "_"
            If sn = "'" Then sn = "_"
            If sn = ":" Then sn = "_"
            If sn = "," Then sn = "_"
            If sn = ">" Then sn = "_"
            If sn = "<" Then sn = "_"
            s = s & sn
        Next
        Return s
    End Function
    ''' <summary>
    ''' Turns a number typed in the current culture into invariant form by removing group separators
    ''' and then making the decimal separator a dot. Under de-DE, "1.234,5" becomes "1234,5" and
    ''' then "1234.5". Doing the steps in the other order would let the dot produced by the second
    ''' step be removed as a group separator in cultures that group with a dot.
    ''' </summary>
    Public Function SQLNum(_NumberText As String) As String
        Dim _DSep As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim _GSep As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
        Return Replace(Replace(_NumberText, _GSep, ""), _DSep, ".")
    End Function
    ''' <summary>
    ''' Escapes the characters that RTF reserves (backslash and braces), so a text shows as
    ''' written inside an RTF group.
    ''' </summary>
    Public Function EscapeRtfText(_Text As String) As String
        If _Text Is Nothing Then Return _Text
        ' The backslash is doubled first, so the backslashes inserted before braces are not
        ' doubled a second time. For example, "{a}" becomes "\{a\}", not "\\{a\\}".
        Return _Text.Replace("\", "\\").Replace("{", "\{").Replace("}", "\}")
    End Function
    ''' <summary>
    ''' Shows the message in a modal critical message box and always returns True once it is
    ''' dismissed. No exception is raised.
    ''' </summary>
    Public Function ThrowNewException(_p_Message As String) As Boolean
        MsgBox(_p_Message, MsgBoxStyle.Critical, "AlroNix Framework 20.")
        Return True
    End Function
    ''' <summary>
    ''' Builds an ArrayList of period-end dates between the two dates, with the time of day dropped.
    ''' In weekly mode, it returns Sundays. In monthly mode, it returns the last day of each month
    ''' from the start month through the stop month.
    ''' </summary>
    Public Function GenerateDateCollection(_StartDate As DateTime, _StopDate As DateTime, Optional _Week As Boolean = False) As ArrayList
        Dim count As Integer
        Dim diff As Integer
        Dim count_before_start As Integer
        Dim list_result As New ArrayList
        If _Week Then
            ' count is the number of weeks between the dates as DateDiff with WeekOfYear reckons
            ' them. The list will hold count + 1 Sundays.
            count = DateDiff(DateInterval.WeekOfYear, _StartDate, _StopDate)
            ' DayOfWeek numbers Sunday as 0. A start on a Wednesday (3) therefore moves 4 days
            ' ahead to the next Sunday, and a start on a Sunday moves a full week ahead.
            diff = _StartDate.DayOfWeek
            If diff <> 0 Then
                list_result.Add(New Date(_StartDate.Year, _StartDate.Month, _StartDate.Day).AddDays(7 - diff))
            Else
                list_result.Add(New Date(_StartDate.Year, _StartDate.Month, _StartDate.Day).AddDays(7))
            End If


            ' Each further entry is seven days after the previous one. When the stop date is
            ' before the start date, count is zero or negative and only the first Sunday is
            ' returned.
            For i As Integer = 1 To count
                list_result.Add((New DateTime(CDate(list_result(i - 1)).Year, CDate(list_result(i - 1)).Month, CDate(list_result(i - 1)).Day)).AddDays(7))
            Next
        Else
            ' DateDiff with Month counts month boundaries and ignores the day of the month. A
            ' start in mid-March and a stop in early May therefore gives 2.
            count_before_start = DateDiff(DateInterval.Month, _StartDate, _StopDate)
            For i As Integer = 1 To count_before_start + 1
                ' Adding i months to the first of the start month and stepping back one day gives
                ' the last day of month i − 1 counted from the start. With 2 from above, the loop
                ' yields the ends of March, April and May. A stop date in an earlier month gives
                ' an empty list.
                list_result.Add((New DateTime(_StartDate.Year, _StartDate.Month, 1)).AddMonths(i).AddDays(-1))
            Next
        End If

        Return list_result
    End Function
    ''' <summary>
    ''' Recalculates four transfer quantities on each given StorageInRows. First, all four are set
    ''' to zero in one raw SQL update. Then, for each row, the sums from inventory-transfer
    ''' documents that carry a document number are written back, each followed by a commit. Rows
    ''' with no matching documents keep the zero from the first step.
    ''' </summary>
    Public Sub CheckInventoryTransferStorageInRows(_uow As DevExpress.Xpo.UnitOfWork, _StorageInRows_Collection_Base As DevExpress.Xpo.XPCollection(Of StorageInRows))
        Dim sWhereString As String = ""
        ' Builds " Oid in ('g1','g2',...)" from the Oids of the rows. An empty collection leaves
        ' the string empty, and the Sub exits before any SQL is run.
        For Each _PossibleStorageTransferRows In _StorageInRows_Collection_Base
            If sWhereString = "" Then
                sWhereString = " Oid in ('" & _PossibleStorageTransferRows.Oid.ToString & "'"
            Else
                sWhereString &= ",'" & _PossibleStorageTransferRows.Oid.ToString & "'"
            End If
        Next
        If sWhereString <> "" Then
            sWhereString &= ")"
        Else
            Exit Sub
        End If
        ' MySQL and MS SQL accept the unquoted table and column names. PostgreSQL gets quoted
        ' identifiers instead. For any other SQL type, no reset is run.
        Select Case AlroNix.Module.GeneralFunction.GLOBAL_SQLType
            Case AlroNix.Module.eSQLType.MySQL, eSQLType.MSSQL
                _uow.ExecuteNonQuery("update StorageInRows set QTT_Overstor=0,QTT_Overstor_Will=0,QTT_Overstored=0,QTT_Overstored_Will=0 Where " & sWhereString)
            Case AlroNix.Module.eSQLType.PostgreSQL
                ' The only occurrence of "Oid" in the filter is the column name, because Guid text
                ' is hex digits and dashes. Quoting it therefore leaves the listed values
                ' untouched.
                sWhereString = Replace(sWhereString, "Oid", """Oid""")
                _uow.ExecuteNonQuery("update ""StorageInRows"" set ""QTT_Overstor""=0,""QTT_Overstor_Will""=0,""QTT_Overstored""=0,""QTT_Overstored_Will""=0 Where " & sWhereString)
        End Select

        ' The outer loop runs four grouped queries per row. Each query is filtered to this row's
        ' Oid, so it yields at most one group.
        For Each _PossibleStorageTransferRows In _StorageInRows_Collection_Base

            ' Sums QTT over the links from output rows to this input row, where the output
            ' document is an inventory transfer, has a document number and has IsEditable = False.
            ' The sum goes into QTT_Overstor.
            Dim _Result_QTT_Overstor_Will = From _StorageOutRowsInRows In New DevExpress.Xpo.XPQuery(Of StorageOutRowsInRows)(_uow)
                                            Where _StorageOutRowsInRows.StorageOutRows.StorageOutHeader.StorageMoveType.MoveType = eMoveType.InventoryTransfer And
                                                    _StorageOutRowsInRows.StorageOutRows.StorageOutHeader.IsEditable = False And Not String.IsNullOrEmpty(_StorageOutRowsInRows.StorageOutRows.StorageOutHeader.DocumentNumber) And _StorageOutRowsInRows.StorageOutRows.StorageOutHeader IsNot Nothing And
                                                    _StorageOutRowsInRows.StorageInRows.Oid = _PossibleStorageTransferRows.Oid
                                            Group By _Grouped_StorageInRows = _StorageOutRowsInRows.StorageInRows.Oid Into g = Group
                                            Select New With {.StorageInRows = _Grouped_StorageInRows, .QTT_Sum = g.Sum(Function(inv As StorageOutRowsInRows) inv.QTT)}
            For Each _Rec In _Result_QTT_Overstor_Will
                ' The grouped key is the Oid, so the row is looked up again in the same unit of
                ' work before the sum is assigned and committed.
                Dim _StorageCreateInRow As StorageInRows = _uow.FindObject(Of StorageInRows)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", _Rec.StorageInRows.ToString))
                If _StorageCreateInRow IsNot Nothing Then

                    _StorageCreateInRow.QTT_Overstor = _Rec.QTT_Sum
                    _uow.CommitChanges()
                End If
            Next

            ' Uses the same filter as above, but with IsEditable = True, and sums QTT_Will into
            ' QTT_Overstor_Will.
            Dim _Result_QTT_Overstor_ElfogHalasztva = From _StorageOutRowsInRows In New DevExpress.Xpo.XPQuery(Of StorageOutRowsInRows)(_uow)
                                                      Where _StorageOutRowsInRows.StorageOutRows.StorageOutHeader.StorageMoveType.MoveType = eMoveType.InventoryTransfer And
                                                    _StorageOutRowsInRows.StorageOutRows.StorageOutHeader.IsEditable = True And Not String.IsNullOrEmpty(_StorageOutRowsInRows.StorageOutRows.StorageOutHeader.DocumentNumber) And _StorageOutRowsInRows.StorageOutRows.StorageOutHeader IsNot Nothing And
                                                    _StorageOutRowsInRows.StorageInRows.Oid = _PossibleStorageTransferRows.Oid
                                                      Group By _Grouped_StorageInRows = _StorageOutRowsInRows.StorageInRows.Oid Into g = Group
                                                      Select New With {.StorageInRows = _Grouped_StorageInRows, .QTT_Sum = g.Sum(Function(inv As StorageOutRowsInRows) inv.QTT_Will)}
            For Each _Rec In _Result_QTT_Overstor_ElfogHalasztva
                Dim _StorageCreateInRow As StorageInRows = _uow.FindObject(Of StorageInRows)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", _Rec.StorageInRows.ToString))
                If _StorageCreateInRow IsNot Nothing Then

                    _StorageCreateInRow.QTT_Overstor_Will = _Rec.QTT_Sum
                    _uow.CommitChanges()
                End If
            Next


            ' Sums QTT over input rows whose StorageInRowsFrom is this row, where the input
            ' document is an inventory transfer, has a document number and has IsEditable = False.
            ' The sum goes into QTT_Overstored.
            Dim _Result_QTT_Overstored = From _StorageInRows In New DevExpress.Xpo.XPQuery(Of StorageInRows)(_uow)
                                         Where _StorageInRows.StorageInHeader IsNot Nothing And Not String.IsNullOrEmpty(_StorageInRows.StorageInHeader.DocumentNumber) AndAlso
                                               _StorageInRows.StorageInHeader.StorageMoveType.MoveType = eMoveType.InventoryTransfer And
                                               _StorageInRows.StorageInHeader.IsEditable = False And
                                               _StorageInRows.StorageInRowsFrom.Oid = _PossibleStorageTransferRows.Oid
                                         Group By _Grouped_StorageInRows = _StorageInRows.StorageInRowsFrom.Oid Into g = Group
                                         Select New With {.StorageInRows = _Grouped_StorageInRows, .QTT_Sum = g.Sum(Function(inv As StorageInRows) inv.QTT)}
            For Each _Rec In _Result_QTT_Overstored
                Dim _StorageCreateInRow As StorageInRows = _uow.FindObject(Of StorageInRows)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", _Rec.StorageInRows.ToString))
                If _StorageCreateInRow IsNot Nothing Then

                    _StorageCreateInRow.QTT_Overstored = _Rec.QTT_Sum
                    _uow.CommitChanges()
                End If
            Next

            ' Uses the same filter as above, but with IsEditable = True, and sums QTT_Will into
            ' QTT_Overstored_Will.
            Dim _Result_QTT_Overstored_ElfogHalasztva = From _StorageInRows In New DevExpress.Xpo.XPQuery(Of StorageInRows)(_uow)
                                                        Where _StorageInRows.StorageInHeader IsNot Nothing And Not String.IsNullOrEmpty(_StorageInRows.StorageInHeader.DocumentNumber) AndAlso
                                               _StorageInRows.StorageInHeader.StorageMoveType.MoveType = eMoveType.InventoryTransfer And
                                               _StorageInRows.StorageInHeader.IsEditable = True And
                                               _StorageInRows.StorageInRowsFrom.Oid = _PossibleStorageTransferRows.Oid
                                                        Group By _Grouped_StorageInRows = _StorageInRows.StorageInRowsFrom.Oid Into g = Group
                                                        Select New With {.StorageInRows = _Grouped_StorageInRows, .QTT_Sum = g.Sum(Function(inv As StorageInRows) inv.QTT_Will)}
            For Each _Rec In _Result_QTT_Overstored_ElfogHalasztva
                Dim _StorageCreateInRow As StorageInRows = _uow.FindObject(Of StorageInRows)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", _Rec.StorageInRows.ToString))
                If _StorageCreateInRow IsNot Nothing Then

                    _StorageCreateInRow.QTT_Overstored_Will = _Rec.QTT_Sum
                    _uow.CommitChanges()
                End If
            Next


        Next
    End Sub
End Module
