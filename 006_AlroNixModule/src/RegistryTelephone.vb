' Persistent telephone-registry row that stores gross amounts per expense group and derives net
' and VAT parts from some of them. Setting the gross Internet, telephone or other-default-VAT
' amount recomputes its dependent fields with the VAT_DEFAULTVAT rate from the linked
' RegistryTelephoneParameters. This happens only outside session loading and saving, so values
' read from or written to the database stay as stored. RegistryTelephoneParameters therefore has
' to be assigned before these gross amounts are edited, since the setters read it without a null
' check. Parking and no-VAT amounts are kept as entered, and RowTotalBrutto adds all five gross
' amounts.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System
Imports System.ComponentModel
<CreatableItem(False)>
<NavigationItem(False)>
<DefaultClassOptions()>
Public Class RegistryTelephone
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here (https://documentation.devexpress.com/eXpressAppFramework/CustomDocument2834).
    End Sub

    Private _GLAccounts As GLAccounts
    <Browsable(False)>
    Public Property GLAccounts As GLAccounts
        Get
            Return _GLAccounts
        End Get
        Set(value As GLAccounts)
            SetPropertyValue(Of GLAccounts)("GLAccounts", _GLAccounts, value)
        End Set
    End Property


    Private _RegistryHeader As RegistryHeader
    Public Property RegistryHeader As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(value As RegistryHeader)
            SetPropertyValue(Of RegistryHeader)("RegistryHeader", _RegistryHeader, value)
        End Set
    End Property

    Private _RegistryTelephoneParameters As RegistryTelephoneParameters
    Public Property RegistryTelephoneParameters As RegistryTelephoneParameters
        Get
            Return _RegistryTelephoneParameters
        End Get
        Set(value As RegistryTelephoneParameters)
            SetPropertyValue(Of RegistryTelephoneParameters)("RegistryTelephoneParameters", _RegistryTelephoneParameters, value)
        End Set
    End Property

    Private _UniqueObjects As UniqueObjects
    Public Property UniqueObjects As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(value As UniqueObjects)
            SetPropertyValue(Of UniqueObjects)("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property

    Private _Amount_Brutto_INTERNET As Double
    Public Property Amount_Brutto_INTERNET As Double
        Get
            Return _Amount_Brutto_INTERNET
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("Amount_Brutto_INTERNET", _Amount_Brutto_INTERNET, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then

                ' Net is gross divided by one plus the rate, rounded to whole units away from
                ' zero, and VAT takes the remainder; with a rate of 0.22 a gross of 122 gives net
                ' 100 and VAT 22. Without a VAT record the whole gross is net.
                If RegistryTelephoneParameters.VAT_DEFAULTVAT IsNot Nothing Then
                    Amount_Netto_INTERNET = Math.Round(value / (1 + RegistryTelephoneParameters.VAT_DEFAULTVAT.KeyValue), 0, MidpointRounding.AwayFromZero)
                    Amount_VAT_INTERNET = Math.Round(value - Amount_Netto_INTERNET, 0, MidpointRounding.AwayFromZero)
                Else
                    Amount_Netto_INTERNET = value
                    Amount_VAT_INTERNET = 0
                End If
            End If
        End Set
    End Property

    Private _Amount_Netto_INTERNET As Double
    Public Property Amount_Netto_INTERNET As Double
        Get
            Return _Amount_Netto_INTERNET
        End Get
        Set(value As Double)
            ' Filled by the gross setter but also editable on its own; a direct edit stays until
            ' the gross Internet amount is set again.
            SetPropertyValue(Of Double)("Amount_Netto_INTERNET", _Amount_Netto_INTERNET, value)
        End Set
    End Property

    Private _Amount_VAT_INTERNET As Double
    Public Property Amount_VAT_INTERNET As Double
        Get
            Return _Amount_VAT_INTERNET
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("Amount_VAT_INTERNET", _Amount_VAT_INTERNET, value)
        End Set
    End Property

    Private _Amount_Brutto_PARKING As Double
    Public Property Amount_Brutto_PARKING As Double
        Get
            Return _Amount_Brutto_PARKING
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("Amount_Brutto_PARKING", _Amount_Brutto_PARKING, value)
        End Set
    End Property

    Private _Amount_Brutto_TELEPHON As Double
    Public Property Amount_Brutto_TELEPHON As Double
        Get
            Return _Amount_Brutto_TELEPHON
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("Amount_Brutto_TELEPHON", _Amount_Brutto_TELEPHON, value)

            ' The telephone amount is split differently: VAT is charged only on 70 percent of the
            ' gross, and the net remainder is divided 80/20 into two parts, all rounded to cents
            ' away from zero.
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                If RegistryTelephoneParameters.VAT_DEFAULTVAT IsNot Nothing Then
                    ' With gross 100 and rate 0.25: 70 percent is 70.00, its net 70.00/1.25 is
                    ' 56.00, VAT 56.00*0.25 is 14.00, the net base 100 - 14 is 86.00, of which 80
                    ' percent is 68.80 and the rest 17.20; the 20 part is a plain difference, so
                    ' it is not rounded again.
                    Dim A_Amount_Netto_1 As Double = Math.Round(Math.Round(value * 0.7, 2, MidpointRounding.AwayFromZero) / (1 + RegistryTelephoneParameters.VAT_DEFAULTVAT.KeyValue), 2, MidpointRounding.AwayFromZero)
                    Amount_VAT_TELEPHON_70 = Math.Round(A_Amount_Netto_1 * RegistryTelephoneParameters.VAT_DEFAULTVAT.KeyValue, 2, MidpointRounding.AwayFromZero)
                    A_Amount_Netto_1 = value - Amount_VAT_TELEPHON_70
                    AmountNetto_TELEPHON_80 = Math.Round(A_Amount_Netto_1 * 0.8, 2, MidpointRounding.AwayFromZero)
                    AmountNetto_TELEPHON_20 = A_Amount_Netto_1 - AmountNetto_TELEPHON_80
                Else
                    ' The first value computed here is overwritten at once, so with no VAT record
                    ' the whole gross becomes the net base; a gross of 100 splits into 80 and 20.
                    Dim A_Amount_Netto_1 As Double = Math.Round(Math.Round(value * 0.7, 2, MidpointRounding.AwayFromZero) / (1 + 0), 0, MidpointRounding.AwayFromZero)
                    Amount_VAT_TELEPHON_70 = 0
                    A_Amount_Netto_1 = value - Amount_VAT_TELEPHON_70
                    AmountNetto_TELEPHON_80 = Math.Round(A_Amount_Netto_1 * 0.8, 2, MidpointRounding.AwayFromZero)
                    AmountNetto_TELEPHON_20 = A_Amount_Netto_1 - AmountNetto_TELEPHON_80
                End If

            End If

        End Set
    End Property


    Private _AmountNetto_TELEPHON_80 As Double
    Public Property AmountNetto_TELEPHON_80 As Double
        Get
            Return _AmountNetto_TELEPHON_80
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AmountNetto_TELEPHON_80", _AmountNetto_TELEPHON_80, value)
        End Set
    End Property

    Private _AmountNetto_TELEPHON_20 As Double
    Public Property AmountNetto_TELEPHON_20 As Double
        Get
            Return _AmountNetto_TELEPHON_20
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AmountNetto_TELEPHON_20", _AmountNetto_TELEPHON_20, value)
        End Set
    End Property


    Private _Amount_VAT_TELEPHON_70 As Double
    Public Property Amount_VAT_TELEPHON_70 As Double
        Get
            Return _Amount_VAT_TELEPHON_70
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("Amount_VAT_TELEPHON_70", _Amount_VAT_TELEPHON_70, value)
        End Set
    End Property


    Private _Amount_Brutto_OTHER_DEFAULTVAT As Double
    Public Property Amount_Brutto_OTHER_DEFAULTVAT As Double
        Get
            Return _Amount_Brutto_OTHER_DEFAULTVAT
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("Amount_Brutto_OTHER_DEFAULTVAT", _Amount_Brutto_OTHER_DEFAULTVAT, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If RegistryTelephoneParameters.VAT_DEFAULTVAT IsNot Nothing Then

                    ' Same whole-unit split as the Internet amount, with the remainder going to
                    ' VAT.
                    Amount_Netto_OTHER_DEFAULTVAT = Math.Round(value / (1 + RegistryTelephoneParameters.VAT_DEFAULTVAT.KeyValue), 0, MidpointRounding.AwayFromZero)
                    Amount_VAT_OTHER_DEFAULTVAT = Math.Round(value - Amount_Netto_OTHER_DEFAULTVAT, 0, MidpointRounding.AwayFromZero)
                Else
                    Amount_Netto_OTHER_DEFAULTVAT = value
                    Amount_VAT_OTHER_DEFAULTVAT = 0
                End If

            End If


        End Set
    End Property

    Private _Amount_Netto_OTHER_DEFAULTVAT As Double
    Public Property Amount_Netto_OTHER_DEFAULTVAT As Double
        Get
            Return _Amount_Netto_OTHER_DEFAULTVAT
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("Amount_Netto_OTHER_DEFAULTVAT", _Amount_Netto_OTHER_DEFAULTVAT, value)

        End Set
    End Property

    Private _Amount_VAT_OTHER_DEFAULTVAT As Double
    Public Property Amount_VAT_OTHER_DEFAULTVAT As Double
        Get
            Return _Amount_VAT_OTHER_DEFAULTVAT
        End Get
        Set(value As Double)

            SetPropertyValue(Of Double)("Amount_VAT_OTHER_DEFAULTVAT", _Amount_VAT_OTHER_DEFAULTVAT, value)

        End Set
    End Property


    Private _Amount_Brutto_OTHER_NOVAT As Double
    Public Property Amount_Brutto_OTHER_NOVAT As Double
        Get
            Return _Amount_Brutto_OTHER_NOVAT
        End Get
        Set(value As Double)
            ' Stored as entered; no net or VAT part is derived from it, and the same holds for the
            ' parking amount.
            SetPropertyValue(Of Double)("Amount_Brutto_OTHER_NOVAT", _Amount_Brutto_OTHER_NOVAT, value)
        End Set
    End Property

    ''' <summary>
    ''' Has no setter, so XPO gives it no column; it is summed from the five stored gross amounts on
    ''' each read.
    ''' </summary>
    Public ReadOnly Property RowTotalBrutto() As Double
        Get
            Return Amount_Brutto_INTERNET + Amount_Brutto_OTHER_DEFAULTVAT + Amount_Brutto_OTHER_NOVAT + Amount_Brutto_PARKING + Amount_Brutto_TELEPHON
        End Get
    End Property

End Class
