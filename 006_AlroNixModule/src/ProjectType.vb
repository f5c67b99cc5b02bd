' Project type settings: the CustomersFrom it belongs to, a short name, the NumberGenerator that
' ProjectHeader uses for document numbers, the separator ProjectRows appends to each outline
' segment, and four calendar colours for task duties. The colours are kept as ARGB integers in
' persisted private fields. They are edited through non-persistent Color properties that convert
' in both directions.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class ProjectType
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' AfterConstruction runs only when a new object is created, not when one is loaded. So "."
        ' is the default for new types, and separators already saved are kept.
        Me.SeparatorChar = "."
    End Sub
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property
    Private _NumberGenerator As NumberGenerator
    Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property
    ''' <summary>
    ''' The whole string is appended after each number segment, so "-" gives numbers like "2-1-".
    ''' </summary>
    Private _SeparatorChar As String
    Public Property SeparatorChar() As String
        Get
            Return _SeparatorChar
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SeparatorChar", _SeparatorChar, value)
        End Set
    End Property
#Region "Calendar"
    ''' <summary>
    ''' The Persistent attribute makes XPO map these private fields, which it would otherwise skip,
    ''' under fixed column names.
    ''' </summary>
    <Persistent("DutyColorNotSet")> Private _DutyColorNotSet As Integer
    <Persistent("DutyColorPartnerTask")> Private _DutyColorPartnerTask As Integer
    <Persistent("DutyColorMyTask")> Private _DutyColorMyTask As Integer
    <Persistent("DutyColorSubcontractorTask")> Private _DutyColorSubcontractorTask As Integer
    <NonPersistent()> _
    Public Property DutyColorPartnerTask_NP() As System.Drawing.Color
        Get
            Return System.Drawing.Color.FromArgb(_DutyColorPartnerTask)
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' ToArgb packs alpha, red, green and blue into one Integer, and FromArgb in the getter
            ' unpacks it, so the colour round-trips including transparency. OnChanged is raised
            ' under the stored field's name, which marks the object modified so the new value is
            ' committed.
            _DutyColorPartnerTask = value.ToArgb
            MyBase.OnChanged("DutyColorPartnerTask")
        End Set
    End Property
    <NonPersistent()> _
    Public Property DutyColorNotSet_NP() As System.Drawing.Color
        Get
            Return System.Drawing.Color.FromArgb(_DutyColorNotSet)
        End Get
        Set(ByVal value As System.Drawing.Color)
            _DutyColorNotSet = value.ToArgb
            MyBase.OnChanged("DutyColorNotSet")
        End Set
    End Property
    <NonPersistent()> _
    Public Property DutyColorMyTask_NP() As System.Drawing.Color
        Get
            Return System.Drawing.Color.FromArgb(_DutyColorMyTask)
        End Get
        Set(ByVal value As System.Drawing.Color)
            _DutyColorMyTask = value.ToArgb
            MyBase.OnChanged("DutyColorMyTask")
        End Set
    End Property
    <NonPersistent()> _
    Public Property DutyColorSubcontractorTask_NP() As System.Drawing.Color
        Get
            Return System.Drawing.Color.FromArgb(_DutyColorSubcontractorTask)
        End Get
        Set(ByVal value As System.Drawing.Color)
            _DutyColorSubcontractorTask = value.ToArgb
            MyBase.OnChanged("DutyColorSubcontractorTask")
        End Set
    End Property

#End Region
End Class
