' Persistent link object that joins one Contracts record to one ProductsCredit record. Both
' setters go through SetPropertyValue, which stores the field and raises change notification so
' that XPO tracks the edit.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraPivotGrid.Preview
Imports DevExpress.Persistent.Base

<DefaultClassOptions, NavigationItem(False)>
<CreatableItem(False)>
Public Class ContractProductsCredit
    Inherits DevExpress.Persistent.BaseImpl.BaseObject


    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _Contracts As Contracts
    ''' <summary>
    ''' This is the single end of the association named Contracts-ContractProductsCredit. The
    ''' collection on the Contracts side must use the same association name.
    ''' </summary>
    <Association("Contracts-ContractProductsCredit", GetType(Contracts))>
    Public Property Contract() As Contracts
        Get
            Return _Contracts
        End Get
        Set(value As Contracts)
            SetPropertyValue(Of Contracts)("Contract", _Contracts, value)
        End Set
    End Property


    Private _ProductsCredit As ProductsCredit
    ''' <summary>
    ''' This is a plain reference with no Association attribute, so no back collection is declared
    ''' for it here.
    ''' </summary>
    Public Property ProductsCredit() As ProductsCredit
        Get
            Return _ProductsCredit
        End Get
        Set(value As ProductsCredit)
            SetPropertyValue(Of ProductsCredit)("ProductsCredit", _ProductsCredit, value)
        End Set
    End Property

End Class
