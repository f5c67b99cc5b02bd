' Persistent settings record for telephone registries, tied to one CustomersFrom, that names a
' Controlling target for each expense group and the VAT records for them. Its Controlling
' references follow the groups of RegistryTelephone: Internet, parking, the 80 and 20 parts of the
' telephone net amount, other amounts with default VAT and other amounts without VAT.
' VAT_DEFAULTVAT supplies the KeyValue rate that RegistryTelephone uses to split gross into net
' and VAT; when it is empty, those splits treat the amounts as carrying no VAT. Every property
' goes through SetPropertyValue, so changes are tracked and saved like any XPO field.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
<CreatableItem(False)>
<NavigationItem(False)>
<DefaultClassOptions()>
Public Class RegistryTelephoneParameters
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here (https://documentation.devexpress.com/eXpressAppFramework/CustomDocument2834).
    End Sub

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property


    Private _Controlling_INTERNET As Controlling
    Public Property Controlling_INTERNET As Controlling
        Get
            Return _Controlling_INTERNET
        End Get
        Set(value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling_INTERNET", _Controlling_INTERNET, value)
        End Set
    End Property

    Private _Controlling_PARKING As Controlling
    Public Property Controlling_PARKING As Controlling
        Get
            Return _Controlling_PARKING
        End Get
        Set(value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling_PARKING", _Controlling_PARKING, value)
        End Set
    End Property

    ''' <summary>
    ''' This target and the next match the two net parts that RegistryTelephone splits the telephone
    ''' amount into, AmountNetto_TELEPHON_80 and AmountNetto_TELEPHON_20.
    ''' </summary>
    Private _Controlling_TELEPHON_80 As Controlling
    Public Property Controlling_TELEPHON_80 As Controlling
        Get
            Return _Controlling_TELEPHON_80
        End Get
        Set(value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling_TELEPHON_80", _Controlling_TELEPHON_80, value)
        End Set
    End Property

    Private _Controlling_TELEPHON_20 As Controlling
    Public Property Controlling_TELEPHON_20 As Controlling
        Get
            Return _Controlling_TELEPHON_20
        End Get
        Set(value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling_TELEPHON_20", _Controlling_TELEPHON_20, value)
        End Set
    End Property


    Private _Controlling_OTHER_DEFAULTVAT As Controlling
    Public Property Controlling_OTHER_DEFAULTVAT As Controlling
        Get
            Return _Controlling_OTHER_DEFAULTVAT
        End Get
        Set(value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling_OTHER_DEFAULTVAT", _Controlling_OTHER_DEFAULTVAT, value)
        End Set
    End Property

    Private _Controlling_OTHER_NOVAT As Controlling
    Public Property Controlling_OTHER_NOVAT As Controlling
        Get
            Return _Controlling_OTHER_NOVAT
        End Get
        Set(value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling_OTHER_NOVAT", _Controlling_OTHER_NOVAT, value)
        End Set
    End Property

    ''' <summary>
    ''' KeyValue is used as a fraction added to one, so a rate of 0.22 makes RegistryTelephone
    ''' divide gross by 1.22; leaving this empty makes net equal gross there.
    ''' </summary>
    Private _VAT_DEFAULTVAT As VAT
    Public Property VAT_DEFAULTVAT As VAT
        Get
            Return _VAT_DEFAULTVAT
        End Get
        Set(value As VAT)
            SetPropertyValue(Of VAT)("VAT_DEFAULTVAT", _VAT_DEFAULTVAT, value)
        End Set
    End Property


    ''' <summary>
    ''' Pairs with the no-VAT group; RegistryTelephone stores Amount_Brutto_OTHER_NOVAT without any
    ''' split.
    ''' </summary>
    Private _VAT_NOVAT As VAT
    Public Property VAT_NOVAT As VAT
        Get
            Return _VAT_NOVAT
        End Get
        Set(value As VAT)
            SetPropertyValue(Of VAT)("VAT_NOVAT", _VAT_NOVAT, value)
        End Set
    End Property



End Class
