''' <summary>
''' Plain string holder with no logic or persistence: address and tax fields under the Sajátcég_ and
''' Partner_ prefixes, name, email and mobile under Kapcsolat_, plus one Ajánlat_Dokumentum_Sorszám
''' value. Every property is an auto-property, so any field left unassigned stays Nothing.
''' </summary>
Public Class OfferOutRTF
    Public Property Sajátcég_Teljesnév() As String
    Public Property Sajátcég_Irányítószám() As String
    Public Property Sajátcég_Város() As String
    Public Property Sajátcég_Utca() As String
    Public Property Sajátcég_Ország() As String
    Public Property Sajátcég_Adószám() As String
    Public Property Sajátcég_Adószám_EU() As String

    Public Property Partner_Teljesnév() As String
    Public Property Partner_Irányítószám() As String
    Public Property Partner_Város() As String
    Public Property Partner_Utca() As String
    Public Property Partner_Ország() As String
    Public Property Partner_Adószám() As String
    Public Property Partner_Adószám_EU() As String

    Public Property Kapcsolat_Teljesnév() As String
    Public Property Kapcsolat_Email() As String
    Public Property Kapcsolat_Mobil() As String

    Public Property Ajánlat_Dokumentum_Sorszám() As String

End Class
