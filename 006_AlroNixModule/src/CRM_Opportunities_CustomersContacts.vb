Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Links one opportunity to one contact. Save validation requires both references, so no link
''' record can be stored with either side empty.
''' </summary>
<DefaultClassOptions()> _
Public Class CRM_Opportunities_CustomersContacts
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    Private _CRM_Opportunities As CRM_Opportunities
    ''' <summary>
    ''' This rule is checked only in the Save context, so the field may stay empty until the object
    ''' is saved.
    ''' </summary>
    <RuleRequiredField("CRM_Opportunities_CustomersContacts - CRM_Opportunities", DefaultContexts.Save)> _
    Public Property CRM_Opportunities() As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set(ByVal value As CRM_Opportunities)
            SetPropertyValue("CRM_Opportunities", _CRM_Opportunities, value)
        End Set
    End Property

    Private _Contacts As Contacts
    <RuleRequiredField("CRM_Opportunities_CustomersContacts - Contacts", DefaultContexts.Save)> _
    Public Property Contacts() As Contacts
        Get
            Return _Contacts
        End Get
        Set(ByVal value As Contacts)
            SetPropertyValue("Contacts", _Contacts, value)
        End Set
    End Property


End Class
