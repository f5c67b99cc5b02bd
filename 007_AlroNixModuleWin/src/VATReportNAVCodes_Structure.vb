''' <summary>
''' One field of the VAT return: its NAV field code and the amount summed into it. A value type,
''' so a copy read out of a list is changed and stored back.
''' </summary>
Public Structure VATReportNAVCodes_Structure
    Public VATCode As String
    Public VATValue As Double
End Structure
