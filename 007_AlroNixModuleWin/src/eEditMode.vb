''' <summary>Where a list view customization is kept: the user's own XML (0) or the central XML in the SQL database (1, which needs the SQL server fields).</summary>
Public Enum eEditMode
    eUserXML
    eCentralXML
End Enum
