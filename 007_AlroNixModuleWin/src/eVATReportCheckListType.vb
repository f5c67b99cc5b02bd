''' <summary>Severity of a VAT report check list entry.</summary>
Public Enum eVATReportCheckListType
    eWarning
    eError
End Enum
