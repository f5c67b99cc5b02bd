' Holds the settings a StoragePDACollectionHeader draws on: the NumberGenerator for document
' numbers, a required CustomersFrom record, and two optional ReportData references. It stamps its
' own creator and creation time on construction, and views show those stamps as read-only.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports System.ComponentModel
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' The type is not offered in the New menu, but it is listed under the PDA navigation group and is
''' shown by its NumberGenerator in lookups.
''' </summary>
<CreatableItem(False)> _
<NavigationItem("PDA")> _
<DefaultProperty("NumberGenerator")> _
<DefaultClassOptions()> _
<Appearance("Disable ObjectCreated UserCreated", AppearanceItemType.ViewItem, "1=1", _
 TargetItems:="ObjectCreated;UserCreated", Enabled:=False)> _
Public Class StoragePDAParameters
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Dim _UserCreated As User
    <NonCloneable()> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
    Dim _ObjectCreated As DateTime
    <NonCloneable()> _
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Dim _NumberGenerator As NumberGenerator
    ''' <summary>
    ''' Required on save, because the header's OnSaving calls GetNewNumber on it without a null
    ''' check.
    ''' </summary>
    <RuleRequiredField("StoragePDAParameters-NumberGenerator", DefaultContexts.Save)> _
    Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property
    Dim _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' CustomersFrom must also be set before saving. ReportLocationIn and ReportLocationOut have no
    ''' such rule and may be left empty.
    ''' </summary>
    <RuleRequiredField("StoragePDAParameters-CustomersFrom", DefaultContexts.Save)> _
     Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Dim _ReportLocationIn As ReportData
    Public Property ReportLocationIn() As ReportData
        Get
            Return _ReportLocationIn
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue("ReportLocationIn", _ReportLocationIn, value)
        End Set
    End Property
    Dim _ReportLocationOut As ReportData
    Public Property ReportLocationOut() As ReportData
        Get
            Return _ReportLocationOut
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue("ReportLocationOut", _ReportLocationOut, value)
        End Set
    End Property
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Stamps the same way as the header: the time from GetSQLTime, and the creator as the
        ' current security user resolved by key in this session.
        ObjectCreated = GetSQLTime(Session)
        UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
    End Sub
End Class
