' Persistent workflow definition with a short name, a description, a CustomersFrom reference and
' an ePartnerType value, owning its WorkflowSystemSteps through the WFS-WFSSteps one-to-many
' association.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
<DefaultClassOptions(), NavigationItem("GeneralStock")> _
Public Class WorkflowSystem
    Inherits BaseObject ' FYI BaseObject already implements IXafBaseObject and INotifyPropertyChanged 

    Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' The association name must match the one on WorkflowSystemSteps.WorkflowSystem; GetCollection
    ''' loads the steps on first access, and adding a step here sets that step's WorkflowSystem
    ''' reference.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("WFS-WFSSteps", GetType(WorkflowSystemSteps))> _
    Public ReadOnly Property WorkflowSystemSteps() As XPCollection(Of WorkflowSystemSteps)
        Get
            Return GetCollection(Of WorkflowSystemSteps)("WorkflowSystemSteps")
        End Get
    End Property

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as a reference to a CustomersFrom record; it may be left empty because no validation
    ''' rule applies.
    ''' </summary>
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as the enum value; no default is set, so new records start at ePartnerType's zero
    ''' value.
    ''' </summary>
    Private _PartnerType As ePartnerType
    Public Property PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(value As ePartnerType)
            SetPropertyValue(Of ePartnerType)("PartnerType", _PartnerType, value)
        End Set
    End Property

End Class
