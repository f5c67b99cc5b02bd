''' <summary>
''' The weight of a VAT report check-list item.
''' </summary>
Public Enum eVATReportCheckListType
    eError
    eWarning
End Enum
