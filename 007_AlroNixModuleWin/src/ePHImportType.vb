''' <summary>
''' The source system of an import.
''' </summary>
Public Enum ePHImportType
    eCorner
End Enum
