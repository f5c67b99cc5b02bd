' Enumerations for a danger class and an ADR packing unit, both starting at eNotSet (0).
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.Xpo

Public Enum eDangerClass
    eNotSet
    eClassI
    eClassII
    eClassIII
End Enum

Public Enum eADRPackingUnit
    eNotSet
    eUnit_I
    eUnit_II
    eUnit_III
End Enum
