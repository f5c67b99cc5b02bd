''' <summary>Where an incoming Outlook e-mail is filed.</summary>
Public Enum eEmailTo
    eCRM
    eCRMEstate
    eRegistry
End Enum
