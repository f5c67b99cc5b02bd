' Holds, without storing, replacement values for offer-out rows, each paired with a Change_
' Boolean that marks whether it was chosen. Beyond the offer-in set it adds FinalPricePercent and
' a link to an OfferInRows. It has no methods and applies nothing itself.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports System.ComponentModel

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), NonPersistent>
Public Class OfferOutRows_ChangeGroup
    Inherits BaseObject

#Region "Constructor"
    ''' <summary>
    ''' All nine Change_ flags start False, so a new object marks no field as chosen.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        Change_VAT = False
        Change_Units = False
        Change_RowGroup1 = False
        Change_RowGroup2 = False
        Change_QualityOption = False

        Change_FinalPricePercent = False
        Change_ShortName = False
        Change_Description = False
        Change_OfferInRows = False
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

#End Region

#Region "Properties"

    Public Property VAT As VAT
    Public Property Change_VAT As Boolean

    Public Property Units As Units
    Public Property Change_Units As Boolean

    Public Property RowGroup1 As String
    Public Property Change_RowGroup1 As Boolean

    Public Property RowGroup2 As String
    Public Property Change_RowGroup2 As Boolean

    Public Property QualityOption As QualityOption
    Public Property Change_QualityOption As Boolean


    ''' <summary>
    ''' FinalPricePercent defaults to 0, and that cannot be told apart from an entered 0 except
    ''' through Change_FinalPricePercent.
    ''' </summary>
    Public Property FinalPricePercent As Double
    Public Property Change_FinalPricePercent As Boolean


    Public Property ShortName As String
    Public Property Change_ShortName As Boolean

    Public Property Description As String
    Public Property Change_Description As Boolean
    ''' <summary>
    ''' The lookup for OfferInRows lists only rows whose OfferInHeader has IsEditable false.
    ''' </summary>
    <DataSourceCriteria("OfferInHeader.IsEditable='False'")>
    Public Property OfferInRows As OfferInRows
    Public Property Change_OfferInRows As Boolean
#End Region

#Region "Metodi"


#End Region

End Class
