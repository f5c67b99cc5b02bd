Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model.NodeGenerators
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports System.ComponentModel

''' <summary>
''' Order-rowsadvanceballance kimeneti objektum. Egy megrendeléssorhoz az aktuális kiegyenlítés érték
'''  mellé hozzáadja az adott vevő aktuális egyenlege értékét (Vevőszámla még nem kiegyenlített értéke)
''' </summary>
''' <summary>
''' Output row that pairs an order row with the customer's balance. It is not stored.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<NonPersistent()> _
Public Class OrderInRowsAdvanceBallanceInfo
    Inherits XPObject

    ''' <summary>
    ''' Shared across all instances in the process, so each new object in the list gets a
    ''' distinct Oid.
    ''' </summary>
    Private Shared myOid As Integer = 0

    ''' <summary>
    ''' Létrehozó konstruktor
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        myOid = myOid + 1
        Me.Oid = myOid
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Publikus propertyk
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Property Customers() As Customers
    Public Property OrderInRows() As OrderInRows
    Public Property BallanceHUF_Advance() As Double

    ''' <summary>
    ''' A BallanceHUF_Advance és a OrderInRows.SumPriceBruttoHUF különbsége
    ''' </summary>
    Public ReadOnly Property DifferentHUF() As Double
        Get
            ' Example: a balance of 100000 and a row gross sum of 80000 give 20000. Without an
            ' order row, the whole balance is returned.
            Dim myValue As Double = 0
            If Not Nothing Is Me.OrderInRows Then
                myValue = Me.BallanceHUF_Advance - Me.OrderInRows.SumPriceBruttoHUF
            Else
                myValue = Me.BallanceHUF_Advance

            End If
            Return myValue
        End Get
    End Property


End Class
