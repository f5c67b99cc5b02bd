' Defines a document-number format and issues numbers from per-period counters stored as
' NumberGeneratorSemafor rows. When the year or month is not given, GetNewNumber takes it from the
' database server clock. It then finds or creates the counter row for the generator passed in,
' increments and saves it, and copies that generator's layout settings into this instance. The
' number text comes from CreateSampleString, which joins prefix, tags, serial, year, month, day
' text and suffix in the order set by SerialNumberPlace. SampleString and DisplayName preview the
' format with serial 0.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base.General
Imports AlroNix.[Module].Enums


<DefaultClassOptions()> _
<NavigationItem("GeneralStock")> _
<DefaultProperty("DisplayName")> _
<Appearance("Hide NewNumberPerMonth when NewNumberPerYear is False", AppearanceItemType.ViewItem, "NewNumberPerYear =False", TargetItems:="NewNumberPerMonth", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Disable MonthAfterYear when NewNumberPerMonth is True", AppearanceItemType.ViewItem, "NewNumberPerMonth =True", TargetItems:="MonthAfterYear", Enabled:=False)> _
Public Class NumberGenerator
    Inherits BaseObject

#Region "Public functions"

    ''' <summary>
    ''' Branching reads this instance's NewNumberPerYear, MonthAfterYear, NewNumberPerMonth and
    ''' SerialNumber, while the counter lookups use NGO's Oid, MonthAfterYear and NewNumberPerMonth;
    ''' the untyped result holds the string from CreateSampleString.
    ''' </summary>
    Public Function GetNewNumber(ByVal NGO As NumberGenerator, Optional ByVal _YearString As String = "", Optional ByVal _MonthString As String = "")
        If _YearString = "" Or _YearString Is Nothing Then
            _YearString = Year(GeneralFunction.GetSQLTime(Session)).ToString
        Else


        End If


        ' And binds tighter than Or, so a blank month is filled from the server clock only when
        ' MonthAfterYear is set and otherwise stays empty; Month(...).ToString gives one or two
        ' digits, such as "3".
        If _MonthString = "" And MonthAfterYear Or _MonthString Is Nothing And MonthAfterYear Then
            _MonthString = Month(GeneralFunction.GetSQLTime(Session)).ToString
        End If

        Dim Sem As NumberGeneratorSemafor

        ' With yearly numbering, a monthly counter row is used only when a month is known and NGO
        ' has both MonthAfterYear and NewNumberPerMonth set; otherwise the yearly row for that
        ' year is used, whatever its month.
        If NewNumberPerYear = True Then
            If Not _MonthString = "" And NGO.MonthAfterYear = True And NGO.NewNumberPerMonth = True Then
                Sem = Session.FindObject(Of NumberGeneratorSemafor)(CriteriaOperator.Parse("NumberGenerator=? and YearString=? and MonthString=? and NewNumberPerMonth=?", NGO.Oid, _YearString, _MonthString, True))

            Else
                Sem = Session.FindObject(Of NumberGeneratorSemafor)(CriteriaOperator.Parse("NumberGenerator=? and YearString=? and NewNumberPerMonth=?", NGO.Oid, _YearString, False))

            End If
        Else
            ' Without yearly numbering the counter runs on across years: for year Y the loop
            ' checks yearly rows for Y down to Y-4 and stops at the most recent one found.
            ' Convert.ToInt32 throws FormatException for a non-numeric year.
            For i = Convert.ToInt32(_YearString) To Convert.ToInt32(_YearString) - 4 Step -1
                Sem = Session.FindObject(Of NumberGeneratorSemafor)(CriteriaOperator.Parse("NumberGenerator=? and YearString=? and NewNumberPerMonth=?", NGO.Oid, i.ToString, False))
                If Not Sem Is Nothing Then
                    Exit For
                End If
            Next
            ' If none of those five years has a row, a row from Y-5 is carried into a new row for
            ' Y with the same serial, and the increment below continues its sequence.
            If Sem Is Nothing Then
                Dim OldSem As NumberGeneratorSemafor
                OldSem = Session.FindObject(Of NumberGeneratorSemafor)(CriteriaOperator.Parse("NumberGenerator=? and YearString=? and NewNumberPerMonth=?", NGO.Oid, (Convert.ToInt32(_YearString) - 5).ToString, False))
                If Not OldSem Is Nothing Then
                    Sem = New NumberGeneratorSemafor(Session)
                    Sem.NumberGenerator = NGO
                    Sem.YearString = _YearString
                    Sem.MonthString = _MonthString
                    Sem.SerialNumber = OldSem.SerialNumber
                    Sem.Save()
                End If
            End If
        End If

        ' With no counter row at all, a new one starts at this generator's own SerialNumber plus
        ' one, so SerialNumber 0 makes the first issued number 1.
        If Sem Is Nothing Then

            Sem = New NumberGeneratorSemafor(Session)
            Sem.NumberGenerator = NGO
            Sem.YearString = _YearString
            Sem.MonthString = _MonthString
            Sem.SerialNumber = Me.SerialNumber + 1

            ' Boolean compared to Nothing means "is True", so the row is marked monthly only when
            ' this instance's NewNumberPerMonth and NewNumberPerYear are both set.
            If Not _NewNumberPerMonth = Nothing And NewNumberPerYear = True Then
                Sem.NewNumberPerMonth = True
            End If

            Sem.Save()
        Else
            ' An existing row goes up by one; unless this instance has both NewNumberPerMonth and
            ' NewNumberPerYear set, the row's MonthString is replaced with the current month.
            Sem.SerialNumber += 1
            If Not _NewNumberPerMonth = Nothing And NewNumberPerYear = True Then
            Else
                Sem.MonthString = _MonthString
            End If

            Sem.Save()
        End If

        ' NGO's layout settings are written straight into this instance's backing fields,
        ' bypassing the setters, so the formatting below uses NGO's prefix, tags, digits, year
        ' format and placement; CurrentDay and CurrentDayFormat still come from this instance.
        _PrefixString = NGO.PrefixString
        _PrefixTag = NGO.PrefixTag
        _SuffixString = NGO.SuffixString
        _SuffixTag = NGO.SuffixTag
        _SerialNumberPlace = NGO.SerialNumberPlace
        _SerialNumberDigit = NGO.SerialNumberDigit
        _YearFormat = NGO.YearFormat
        _NewNumberPerYear = NGO.NewNumberPerYear
        _MonthAfterYear = NGO.MonthAfterYear
        GetNewNumber = CreateSampleString(Sem.YearString, Sem.MonthString, Sem.SerialNumber)
    End Function

    Public Function CreateSampleString(ByVal YearString As String, ByVal MonthString As String, ByVal NumberLong As Long) As String

        Dim actNumberStr As String = ""
        Dim CurrentDayString As String = ""
        Dim resultString As String = ""

        ' Year text follows YearFormat only when NewNumberPerYear is set and is dropped otherwise;
        ' for the string "1234", YearOneDigit gives "4", YearTwoDigit gives "34", YearFourDigit
        ' keeps it and YearNoDigit gives an empty string.
        If NewNumberPerYear = True Then
            Select Case YearFormat
                Case eYearFormat.YearNoDigit

                    YearString = ""
                Case eYearFormat.YearFourDigit
                Case eYearFormat.YearOneDigit
                    YearString = Mid(YearString, 4, 1)
                Case eYearFormat.YearTwoDigit
                    YearString = Mid(YearString, 3, 2)
            End Select
        Else
            YearString = ""
        End If


        ' The serial goes to GeneralFunction.AlignStr with "0" as fill and _SerialNumberDigit as
        ' width; GetNewNumber sets that field from NGO just before calling here.
        actNumberStr = GeneralFunction.AlignStr(NumberLong, GeneralFunction.eDirection.Left, "0", _SerialNumberDigit)
        If CurrentDay = True Then
            CurrentDayString = GeneralFunction.GetSQLTime(Session).ToString(CurrentDayFormat)
        Else
            CurrentDayString = ""
        End If

        ' With MonthAfterYear, a one-character month gets a leading zero and is appended after
        ' SuffixTag, or after SuffixString when the tag field is empty; year "34", tag "/" and
        ' month "3" give "34/03".
        If MonthAfterYear Then
            If MonthString.Length = 1 Then
                MonthString = "0" & MonthString
            End If

            If _SuffixTag = "" Then
                YearString += SuffixString + MonthString
            Else
                YearString += SuffixTag + MonthString
            End If
        End If


        ' SerialNumberPlace picks the layout. With PrefixString "A", both tags "/", SuffixString
        ' "B", year text "34", no day text and serial text S, Center gives "A/S/34/B", Left gives
        ' "A/34/S/B" and Right gives "A/S/B/34". Any other value returns an empty string.
        If _SerialNumberPlace = ePlace.Center Then
            resultString = PrefixString + PrefixTag + actNumberStr + SuffixTag + YearString + CurrentDayString + SuffixTag + SuffixString

        ElseIf _SerialNumberPlace = ePlace.Left Then
            If CurrentDay = True Then
                resultString = PrefixString + PrefixTag + YearString + CurrentDayString + SuffixTag + actNumberStr
            Else
                resultString = PrefixString + PrefixTag + YearString + CurrentDayString + SuffixTag + actNumberStr + SuffixTag + SuffixString
            End If
        ElseIf _SerialNumberPlace = ePlace.Right Then
            resultString = PrefixString + _PrefixTag + actNumberStr + SuffixTag + SuffixString + SuffixTag + YearString + CurrentDayString

        End If

        Return resultString
    End Function

    ''' <summary>
    ''' Preview that formats this instance's own settings with the local clock's year and month and
    ''' serial 0, converting the integers to strings implicitly.
    ''' </summary>
    Public ReadOnly Property SampleString
        Get
            Return CreateSampleString(Year(Now), Month(Now), 0)
        End Get
    End Property

#End Region

#Region "Private properties"
    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Defaults apply only to newly created generators, not loaded ones: serial on the right,
    ''' yearly numbering with a two-digit year, day format ddMMyyyy and monthly numbering off; the
    ''' field initializer supplies four serial digits.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.

        _SerialNumberPlace = ePlace.Right
        OnChanged("SerialNumberPlace")
        _NewNumberPerYear = True
        OnChanged("NewNumberPerYear")
        _YearFormat = eYearFormat.YearTwoDigit
        OnChanged("YearFormat")
        CurrentDayFormat = "ddMMyyyy"
        _NewNumberPerMonth = False
    End Sub


    Private _NumberGeneratorGroups As NumberGeneratorGroups
    <RuleRequiredField("", DefaultContexts.Save)> _
    Public Property NumberGeneratorGroups() As NumberGeneratorGroups
        Get
            Return _NumberGeneratorGroups
        End Get
        Set(value As NumberGeneratorGroups)
            SetPropertyValue(Of NumberGeneratorGroups)("NumberGeneratorGroups", _NumberGeneratorGroups, value)
        End Set
    End Property

    Private _ShortName As String
    <RuleRequiredField("", DefaultContexts.Save)> _
    <ImmediatePostData(True)> _
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _PrefixString As String
    <ImmediatePostData(True)> _
    Public Property PrefixString() As String
        Get
            Return _PrefixString
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("PrefixString", _PrefixString, value)
        End Set
    End Property

    Private _PrefixTag As String
    <ImmediatePostData(True)> _
    Public Property PrefixTag() As String
        Get
            Return _PrefixTag
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("PrefixTag", _PrefixTag, value)
        End Set
    End Property

    Private _SuffixString As String
    <ImmediatePostData(True)> _
    Public Property SuffixString() As String
        Get
            Return _SuffixString
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("SuffixString", _SuffixString, value)
        End Set
    End Property

    Private _SuffixTag As String
    <ImmediatePostData(True)> _
    Public Property SuffixTag() As String
        Get
            Return _SuffixTag
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("SuffixTag", _SuffixTag, value)
        End Set
    End Property

    Private _SerialNumber As Long
    <ImmediatePostData(True)> _
    Public Property SerialNumber() As Long
        Get
            Return _SerialNumber
        End Get
        Set(value As Long)
            SetPropertyValue(Of Long)("SerialNumber", _SerialNumber, value)
        End Set
    End Property

    Private _SerialNumberPlace As ePlace
    <ImmediatePostData(True)> _
    Public Property SerialNumberPlace() As ePlace
        Get
            Return _SerialNumberPlace
        End Get
        Set(value As ePlace)
            SetPropertyValue(Of ePlace)("SerialNumberPlace", _SerialNumberPlace, value)
        End Set
    End Property

    Private _YearFormat As eYearFormat
    <ImmediatePostData(True)> _
    <RuleRequiredField("", DefaultContexts.Save)> _
    Public Property YearFormat() As eYearFormat
        Get
            Return _YearFormat
        End Get
        Set(value As eYearFormat)
            SetPropertyValue(Of eYearFormat)("YearFormat", _YearFormat, value)
        End Set
    End Property

    ''' <summary>
    ''' GetNewNumber reads this to choose between yearly and continuous counters, and
    ''' CreateSampleString reads it to decide whether year text appears.
    ''' </summary>
    Private _NewNumberPerYear As Boolean
    <ImmediatePostData(True)> _
    Public Property NewNumberPerYear() As Boolean
        Get
            Return _NewNumberPerYear
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("NewNumberPerYear", _NewNumberPerYear, value)
        End Set
    End Property

    Private _NewNumberPerMonth As Boolean
    <ImmediatePostData(True)> _
    Public Property NewNumberPerMonth() As Boolean
        Get
            Return _NewNumberPerMonth
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("NewNumberPerMonth", _NewNumberPerMonth, value)
            ' Outside loading and saving, turning monthly numbering on also turns MonthAfterYear
            ' on, which the Appearance rule then disables; turning it off leaves MonthAfterYear
            ' unchanged.
            If Session.IsObjectsLoading = False And Session.IsObjectsSaving = False Then
                If value Then
                    MonthAfterYear = True
                End If
            End If
        End Set
    End Property

    Private _SerialNumberDigit As Long = 4
    <ImmediatePostData(True)> _
    Public Property SerialNumberDigit() As Long
        Get
            Return _SerialNumberDigit
        End Get
        Set(value As Long)
            SetPropertyValue(Of Long)("SerialNumberDigit", _SerialNumberDigit, value)
        End Set
    End Property

    Private _MonthAfterYear As Boolean
    <ImmediatePostData(True)> _
    Public Property MonthAfterYear() As Boolean
        Get
            Return _MonthAfterYear
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("MonthAfterYear", _MonthAfterYear, value)
        End Set
    End Property


    Private _CurrentDay As Boolean
    Public Property CurrentDay() As Boolean
        Get
            Return _CurrentDay
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("CurrentDay", _CurrentDay, value)
        End Set
    End Property

    Private _CurrentDayFormat As String
    Public Property CurrentDayFormat() As String
        Get
            Return _CurrentDayFormat
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("CurrentDayFormat", _CurrentDayFormat, value)
        End Set
    End Property

#End Region


    ''' <summary>
    ''' DefaultProperty makes this the generator's display text; it recomputes SampleString on each
    ''' read and appends ", " and ShortName.
    ''' </summary>
    Public ReadOnly Property DisplayName() As String
        Get
            Return SampleString & ", " & ShortName
        End Get
    End Property

End Class
