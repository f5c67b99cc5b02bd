' Plain holder of string properties that does not derive from an XPO base class, so it is not
' persisted. It has seven Sajátcég_ fields, seven Partner_ fields with the same suffixes and one
' Szerződés_Dokumentum_Sorszám field.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraPivotGrid.Preview

Public Class ContractsRTF
    Public Property Sajátcég_Teljesnév As String
    Public Property Sajátcég_Irányítószám As String
    Public Property Sajátcég_Város As String
    Public Property Sajátcég_Utca As String
    Public Property Sajátcég_Ország As String
    Public Property Sajátcég_Adószám As String
    Public Property Sajátcég_Adószám_EU As String
    Public Property Partner_Teljesnév As String
    Public Property Partner_Irányítószám As String
    Public Property Partner_Város As String
    Public Property Partner_Utca As String
    Public Property Partner_Ország As String
    Public Property Partner_Adószám As String
    Public Property Partner_Adószám_EU As String
    Public Property Szerződés_Dokumentum_Sorszám As String


End Class
