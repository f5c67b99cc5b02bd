' Defines a persistent pricing minimum record with a required short name, a description of
' unlimited length and a price percent. Its validation rules run in the save context, so a missing
' name or a percent outside 0 to 99 blocks saving. The attributes keep it out of navigation and
' out of the new-object menus.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.Validation.ValidationTypeBase
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Xpo.DB
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class PricingMinimum
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Dim _ShortName As String
    <RuleRequiredField("PricingMinimum-ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            ' SetPropertyValue stores the value and raises the property change notification that
            ' XPO and the UI rely on.
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Dim _Description As String
    ''' <summary>
    ''' Size(-1) maps the column to text of unlimited length instead of the default size.
    ''' </summary>
    <Size(-1)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    Dim _PricePercent As Double
    ''' <summary>
    ''' The range is inclusive, so 0 and 99 both save while 99.5 or 100 fail validation.
    ''' </summary>
    <RuleRange("PricingMinimum-PricePercent", DefaultContexts.Save, 0, 99)>
    Public Property PricePercent() As Double
        Get
            Return _PricePercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("PricePercent", _PricePercent, value)
        End Set
    End Property

End Class
