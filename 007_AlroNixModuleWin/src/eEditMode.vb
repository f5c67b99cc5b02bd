''' <summary>
''' Where a list view customization is kept.
''' </summary>
Public Enum eEditMode
    eCentralXML
    eUserXML
End Enum
