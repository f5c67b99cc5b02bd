' Holds one set of parameters tied to a CustomersFrom row, persisted by XPO: an interest value, a
' number generator and three ReportData references. DefaultClassOptions gives the class its
' default views, while NavigationItem(False) keeps it out of the navigation. Every setter goes
' through SetPropertyValue, which updates the backing field and raises the change notice that
' marks the object modified.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' APC parameters of an own company.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
Public Class APCParameters
    Inherits BaseObject

    ''' <summary>
    ''' XPO needs this Session constructor to create and load rows; new objects belong to the
    ''' session passed in.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub


    ''' <summary>
    ''' A plain reference without an Association, so CustomersFrom gets no collection of these rows
    ''' and nothing stops two rows pointing at the same one.
    ''' </summary>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _CustomersFrom As CustomersFrom


    ''' <summary>
    ''' Stored as a plain Double with no range or unit enforced here, so any value, negative
    ''' included, is saved as given.
    ''' </summary>
    Public Property InterestValue() As Double
        Get
            Return _InterestValue
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("InterestValue", _InterestValue, value)
        End Set
    End Property
    Private _InterestValue As Double


    Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property
    Private _NumberGenerator As NumberGenerator


    Public Property ReportData() As ReportData
        Get
            Return _ReportData
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue(Of ReportData)("ReportData", _ReportData, value)
        End Set
    End Property
    Private _ReportData As ReportData


    Public Property ReportDataReviewSheet() As ReportData
        Get
            Return _ReportDataReviewSheet
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue(Of ReportData)("ReportDataReviewSheet", _ReportDataReviewSheet, value)
        End Set
    End Property
    Private _ReportDataReviewSheet As ReportData


    Public Property ReportDataSalesPolicy() As ReportData
        Get
            Return _ReportDataSalesPolicy
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue(Of ReportData)("ReportDataSalesPolicy", _ReportDataSalesPolicy, value)
        End Set
    End Property
    Private _ReportDataSalesPolicy As ReportData
End Class
