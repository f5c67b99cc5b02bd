' A persistent XPO object that groups policy rows under one record and links that record to an APC
' sheet header and a customer source. It also holds a document number and an attached file. Every
' setter goes through SetPropertyValue, so the session tracks each change and saves it on commit.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' Sales policy of APC sheet products: header of its rows.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class APCSheetByProductsSalesPolicyH
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Aggregated makes the rows part of this header, so deleting the header deletes them too. The
    ''' association name must equal the one on the row class's reference, or XPO cannot pair the two
    ''' ends.
    ''' </summary>
    <Association("APCSheetByProductsSalesPolicyH - APCSheetByProductsSalesPolicyR"), Aggregated>
    Public ReadOnly Property APCSheetByProductsSalesPolicyR() As XPCollection(Of APCSheetByProductsSalesPolicyR)
        Get
            ' The string must match the property name, so renaming the property requires changing
            ' this argument too.
            Return GetCollection(Of APCSheetByProductsSalesPolicyR)("APCSheetByProductsSalesPolicyR")
        End Get
    End Property


    Public Property APCSheetHeader() As APCSheetHeader
        Get
            Return _APCSheetHeader
        End Get
        Set(ByVal value As APCSheetHeader)
            ' SetPropertyValue writes the field and raises a change notification only when the new
            ' value differs from the stored one.
            SetPropertyValue(Of APCSheetHeader)("APCSheetHeader", _APCSheetHeader, value)
        End Set
    End Property
    Private _APCSheetHeader As APCSheetHeader


    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _CustomersFrom As CustomersFrom


    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property
    Private _DocumentNumber As String


    Public Property FileData() As FileData
        Get
            Return _FileData
        End Get
        Set(ByVal value As FileData)
            ' The attached file's content lives in a separate FileData object. This property holds
            ' only a reference to it.
            SetPropertyValue(Of FileData)("FileData", _FileData, value)
        End Set
    End Property
    Private _FileData As FileData
End Class
