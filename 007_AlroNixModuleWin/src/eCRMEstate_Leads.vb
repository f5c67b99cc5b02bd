''' <summary>Which lead an e-mail belongs to: CRM (0, CRMEstate_Leads hidden), real estate CRM (1, CRM_Leads and CRM_Opportunities hidden) or neither (2, all hidden).</summary>
Public Enum eCRMEstate_Leads
    eCRM
    eCRMEstate
    eNone
End Enum
