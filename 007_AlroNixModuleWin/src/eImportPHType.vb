''' <summary>What an Excel import of real estate data creates.</summary>
Public Enum eImportPHType
    eApartments
    eOffices
    eGarages
    eContainers
    eInvoiceRows
End Enum
