' Persistent settings record for Intrastat processing that names a customer source, a number
' generator and an optional report. Two rules in the Save context make CustomersFrom and
' NumberGenerator mandatory, while Report may stay empty. Setters use SetPropertyValue so XPO
' tracks each change.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class IntrastatParameters
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' Rule ids are identifiers within the application's validation rules, so a copy of this rule
    ''' needs a new id.
    ''' </summary>
    <RuleRequiredField("IntrastatParameters - CustomersFrom", DefaultContexts.Save)> _
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _NumberGenerator As NumberGenerator
    <RuleRequiredField("IntrastatParameters - NumberGenerator", DefaultContexts.Save)> _
    Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property

    ''' <summary>
    ''' References a stored ReportData report definition; no validation rule applies, so it may be
    ''' left unset.
    ''' </summary>
    Private _Report As ReportData
    Public Property Report() As ReportData
        Get
            Return _Report
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue("Report", _Report, value)
        End Set
    End Property

End Class
