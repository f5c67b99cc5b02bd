''' <summary>
''' Which leads an Outlook e-mail belongs to.
''' </summary>
Public Enum eCRMEstate_Leads
    eCRM
    eCRMEstate
End Enum
