''' <summary>
''' The side of a cash rounding entry, passed as the mode of LiquidAssets.GetChartOfAccounts: eTo is
''' the cash account itself, eFrome the rounding loss and eFromeOverhangReceived the rounding gain
''' (the values of the matching eAccountMode members).
''' </summary>
Public Enum eAccountingTransactionType
    eTo = eAccountMode.Normal
    eFrome = eAccountMode.Minus
    eFromeOverhangReceived = eAccountMode.Plus
End Enum
