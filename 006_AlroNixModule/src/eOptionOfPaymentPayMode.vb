''' <summary>
''' The pay mode of a payment option as order checks name it; the values are those of ePayMode
''' (PaymentOption.PayMode), so eOther is ePayMode.InOther.
''' </summary>
Public Enum eOptionOfPaymentPayMode
    eNotSet = ePayMode.NotSet
    eCash = ePayMode.InCash
    eTransfer = ePayMode.InTransfer
    eOther = ePayMode.InOther
    eBarter = ePayMode.InBarter
    eContinuous = ePayMode.InContinuous
End Enum
