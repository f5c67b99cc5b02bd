''' <summary>
''' Where an incoming e-mail is filed.
''' </summary>
Public Enum eEmailTo
    eCRM
    eRegistry
    eCRMEstate
End Enum
