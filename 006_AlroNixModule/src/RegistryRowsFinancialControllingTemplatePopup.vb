' Non-persistent popup object for choosing a financial-controlling registry template. The user
' picks CustomersFrom and Customers, and the read-only collection lists template registry rows
' matching both. AfterConstruction presets the type to eTechnical. The appearance rule hides
' MasterKey in every view, because its criterion 1=1 always holds, so the key can be carried by
' code but is never shown.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System
Imports System.ComponentModel
<NonPersistent()>
<CreatableItem(False)>
<NavigationItem(False)>
<DefaultClassOptions()>
<Appearance("RegistryRowsFinancialControllingTemplatePopup - Hide MasterKey", AppearanceItemType:="ViewItem", TargetItems:="MasterKey", Criteria:="1=1", Visibility:=ViewItemVisibility.Hide)>
Public Class RegistryRowsFinancialControllingTemplatePopup
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        RRFCT_Type = eRRFCT_Type.eTechnical
    End Sub
    Private _MasterKey As Guid
    Public Property MasterKey() As Guid
        Get
            Return _MasterKey
        End Get
        Set(ByVal value As Guid)
            SetPropertyValue("MasterKey", _MasterKey, value)
        End Set
    End Property


    Private _RRFCT_Type As eRRFCT_Type
    Public Property RRFCT_Type() As eRRFCT_Type
        Get
            Return _RRFCT_Type
        End Get
        Set(value As eRRFCT_Type)
            SetPropertyValue("RRFCT_Type", _RRFCT_Type, value)
        End Set
    End Property


    Private _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' ImmediatePostData posts each change at once, so the view re-reads the template collection
    ''' filtered by the new value; Customers below works the same way.
    ''' </summary>
    <ImmediatePostData()>
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _Customers As Customers
    <ImmediatePostData()>
    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property RegistryRowsFinancialControlling() As XPCollection(Of RegistryRowsFinancialControlling)
        Get
            ' A new XPCollection is built on every read, so the list follows the current
            ' CustomersFrom and Customers; only rows whose header has IsTemplate True qualify.
            Return New XPCollection(Of RegistryRowsFinancialControlling)(Session, CriteriaOperator.Parse("RegistryHeader.IsTemplate=True AND RegistryHeader.CustomersFrom=? AND RegistryHeader.Customers=?", CustomersFrom, Customers))
        End Get

    End Property
End Class
