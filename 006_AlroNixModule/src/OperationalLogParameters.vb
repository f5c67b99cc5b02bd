' Holds the settings for one workplace of a CustomersFrom: the number generator, the report and
' the log type. OperationalLog finds this record by WorkPlace and CustomersFrom when its workplace
' is chosen. It then draws its document number from NumberGenerator on the first save. Every
' reference here is required, and new records default to the General type.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions(), CreatableItem(False), NavigationItem(False)>
Public Class OperationalLogParameters
    Inherits BaseObject
    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' AfterConstruction runs only for new records, so a stored type is never reset on load.
        OperationalLogType = eOperationalLogType.General
    End Sub

    Private _CustomersFrom As CustomersFrom
    <RuleRequiredField("OperationalLogParameters - CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _NumberGenerator As NumberGenerator
    ''' <summary>
    ''' NumberGenerator is required because OperationalLog.OnSaving dereferences it to number new
    ''' logs.
    ''' </summary>
    <RuleRequiredField("OperationalLogParameters - NumberGenerator", DefaultContexts.Save)>
    Public Property NumberGenerator As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(value As NumberGenerator)
            SetPropertyValue("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property

    Private _WorkPlace As WorkPlace
    ''' <summary>
    ''' The unique rule lets each workplace appear in at most one parameters record. So the lookup
    ''' in OperationalLog finds at most one match per workplace.
    ''' </summary>
    <RuleUniqueValue("OperationalLogParameters - WorkPlace - UniqueValue", DefaultContexts.Save)>
    <DataSourceCriteria("CustomersFrom='@This.CustomersFrom'")>
    <RuleRequiredField("OperationalLogParameters - WorkPlace - RequiredField", DefaultContexts.Save)>
    Public Property WorkPlace As WorkPlace
        Get
            Return _WorkPlace
        End Get
        Set(value As WorkPlace)
            SetPropertyValue("WorkPlace", _WorkPlace, value)
        End Set
    End Property

    Private _ReportData As ReportData
    <RuleRequiredField("OperationalLogParameters - ReportData", DefaultContexts.Save)>
    Public Property ReportData As ReportData
        Get
            Return _ReportData
        End Get
        Set(value As ReportData)
            SetPropertyValue("ReportData", _ReportData, value)
        End Set
    End Property

    Private _OperationalLogType As eOperationalLogType
    Public Property OperationalLogType As eOperationalLogType
        Get
            Return _OperationalLogType
        End Get
        Set(value As eOperationalLogType)
            SetPropertyValue("OperationalLogType", _OperationalLogType, value)
        End Set
    End Property
End Class
