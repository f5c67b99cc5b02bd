''' <summary>
''' Which account of a liquid asset LiquidAssets.GetChartOfAccounts returns: its own (Normal), the
''' rounding loss account (Minus) or the rounding gain account (Plus).
''' </summary>
Public Enum eAccountMode
    Normal = 0
    Minus = 1
    Plus = 2
End Enum
