' Persistent lookup of meeting types, shown under the Support navigation group but not creatable
' from the New menu. CustomersMeeting copies a type's ShortName into its own empty ShortName when
' the type is chosen, and the print action in CustomersMeeting_VC previews the type's ReportData
' for the selected meeting.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions()>
<NavigationItem("Support")>
<CreatableItem(False)>
Public Class CustomersMeetingType
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Dim _ShortName As String
    <RuleRequiredField("CustomersMeetingType - ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("ShortName", _ShortName, Value)
        End Set
    End Property

    Dim _Description As String
    <Size(SizeAttribute.Unlimited)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("Description", _Description, Value)
        End Set
    End Property

    Private _ReportData As ReportData
    ''' <summary>
    ''' Required on save, so every stored type has a report for the print action to show.
    ''' </summary>
    <RuleRequiredField("CustomersMeetingType - ReportData", DefaultContexts.Save)>
    Public Property ReportData As ReportData
        Get
            Return _ReportData
        End Get
        Set(value As ReportData)
            SetPropertyValue("ReportData", _ReportData, value)
        End Set
    End Property

End Class
