''' <summary>Outcome of a call of a CRM lead activity; the zero member is a real outcome (the call went through).</summary>
Public Enum eEventStatus
    eSuccessful
    eNoAnswer
    eBusy
    eCallBack
End Enum
