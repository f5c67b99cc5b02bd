' Stores ledger settings for one CustomersFrom: the main number generator, the generators for
' rate-difference, rounding, revaluation and late-charge entries, and the debit and credit
' Controlling for late charges. Save validation requires CustomersFrom, the main generator and the
' rate-difference, rounding and revaluation generators. The late-charge generator and both
' late-charge Controlling values may stay empty. All values persist through SetPropertyValue with
' no side effects.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base.General
''' <exclude />
<DefaultClassOptions(), NavigationItem("FinancialStock")> _
Public Class GLMixedNG
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' Together these rules make CustomersFrom the key of the settings: it must be set, and saving
    ''' a second settings object with a CustomersFrom that is already used is rejected.
    ''' </summary>
    <RuleRequiredField("GLMixedNG-CustomersFrom", DefaultContexts.Save), RuleUniqueValue("GLMixedNG-CustomersFrom-Unique", DefaultContexts.Save)> _
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal Value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, Value)
        End Set
    End Property
    Dim _CustomersFrom As CustomersFrom

    <RuleRequiredField("GLMixed-NumberGenerator", DefaultContexts.Save)>
    Public Property NumberGenerator As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal Value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator", _NumberGenerator, Value)
        End Set
    End Property
    Dim _NumberGenerator As NumberGenerator

    ''' <summary>
    ''' Required on save, as are the rounding and revaluation generators below.
    ''' </summary>
    <RuleRequiredField("", DefaultContexts.Save)>
    Public Property NumberGenerator_RateDiff As NumberGenerator
        Get
            Return _NumberGenerator_RateDiff
        End Get
        Set(ByVal Value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator_RateDiff", _NumberGenerator_RateDiff, Value)
        End Set
    End Property
    Dim _NumberGenerator_RateDiff As NumberGenerator

    <RuleRequiredField("", DefaultContexts.Save)>
    Public Property NumberGenerator_Rounding As NumberGenerator
        Get
            Return _NumberGenerator_Rounding
        End Get
        Set(ByVal Value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator_Rounding", _NumberGenerator_Rounding, Value)
        End Set
    End Property
    Dim _NumberGenerator_Rounding As NumberGenerator

    <RuleRequiredField("", DefaultContexts.Save)>
    Public Property NumberGenerator_Revaluation As NumberGenerator
        Get
            Return _NumberGenerator_Revaluation
        End Get
        Set(ByVal Value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator_Revaluation", _NumberGenerator_Revaluation, Value)
        End Set
    End Property
    Dim _NumberGenerator_Revaluation As NumberGenerator
    ''' <summary>
    ''' No validation rule applies, so a settings object can be saved without late-charge numbering;
    ''' the two late-charge Controlling values below are likewise optional.
    ''' </summary>
    Public Property NumberGenerator_LateCharges As NumberGenerator
        Get
            Return _NumberGenerator_LateCharges
        End Get
        Set(ByVal Value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator_LateCharges", _NumberGenerator_LateCharges, Value)
        End Set
    End Property
    Dim _NumberGenerator_LateCharges As NumberGenerator

    Public Property DebitControlling_LateCharges As Controlling
        Get
            Return _DebitControlling_LateCharges
        End Get
        Set(ByVal Value As Controlling)
            SetPropertyValue(Of Controlling)("DebitControlling_LateCharges", _DebitControlling_LateCharges, Value)
        End Set
    End Property
    Dim _DebitControlling_LateCharges As Controlling
    Public Property CreditControlling_LateCharges As Controlling
        Get
            Return _CreditControlling_LateCharges
        End Get
        Set(ByVal Value As Controlling)
            SetPropertyValue(Of Controlling)("CreditControlling_LateCharges", _CreditControlling_LateCharges, Value)
        End Set
    End Property
    Dim _CreditControlling_LateCharges As Controlling

End Class
