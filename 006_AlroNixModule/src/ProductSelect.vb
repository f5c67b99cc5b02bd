' Maps product rows onto vv_ProductSelect, each with its computed storage, so they can be picked
' in the product finder. Rows cannot be created from the UI and have no navigation entry.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Linq

Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions()> _
<DefaultProperty("DisplayName")> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<Persistent("vv_ProductSelect")> _
<Appearance("Set QTT_Will Font style", AppearanceItemType:="ViewItem", FontStyle:=FontStyle.Bold, BackColor:="240,240,240", TargetItems:="QTT_Will")> _
Public Class ProductSelect
    Inherits XPLiteObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    <Key(True)> _
    <Persistent("Oid")> _
    Public Oid As Guid
    <Persistent("Products")> _
    Public Products As Products
    <Persistent("StorageComputed")> _
    Public StorageComputed As StorageComputed
    ''' <summary>
    ''' Requires Products to be set. The result is the product number and short name joined by a
    ''' comma and a space.
    ''' </summary>
    Public ReadOnly Property DisplayName As String
        Get
            Return String.Concat(Products.ProductNumber, ", ", Products.ShortName)
        End Get
    End Property
    ''' <summary>
    ''' Held in memory only and never stored. The Appearance rule on the class shows it bold on a
    ''' light grey background.
    ''' </summary>
    <NonPersistent()> _
    Public QTT_Will As Double
End Class
