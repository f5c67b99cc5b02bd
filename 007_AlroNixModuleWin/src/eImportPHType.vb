''' <summary>
''' What an import of immovables brings in.
''' </summary>
Public Enum eImportPHType
    eApartments
    eOffices
    eGarages
    eContainers
    eInvoiceRows
End Enum
