''' <summary>The source system of an imported name parameter (the SQL imports Corner and Daltenia).</summary>
Public Enum ePHImportType
    eCorner
    eDaltenia
End Enum
