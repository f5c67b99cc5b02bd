' Holds, without storing, a set of replacement values for offer-in rows. Each value is paired with
' a Change_ Boolean of the same stem that marks whether that value was chosen. The object only
' carries data: it has no methods, and nothing in it reads the flags or applies the values.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports System.ComponentModel

<DefaultClassOptions(), NonPersistent(), NavigationItem(False), CreatableItem(False)>
Public Class OfferInRows_ChangeGroup
    Inherits BaseObject

#Region "Constructor"
    ''' <summary>
    ''' Every Change_ flag is cleared before AfterConstruction runs, so a fresh object starts with
    ''' no field marked as chosen.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        Change_ShortName = False
        Change_Description = False
        Change_DescriptionPrivate = False
        Change_QualityOption = False
        Change_Units = False
        Change_VAT = False
        Change_RowGroup1 = False
        Change_RowGroup2 = False
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()


    End Sub


#End Region

#Region "Properties"

    ''' <summary>
    ''' These are auto-implemented properties, so assigning them does not go through
    ''' SetPropertyValue and raises no property-change notification.
    ''' </summary>
    Public Property ShortName As String
    Public Property Change_ShortName As Boolean


    Public Property Description As String
    Public Property Change_Description As Boolean

    Public Property DescriptionPrivate As String
    Public Property Change_DescriptionPrivate As Boolean

    Public Property QualityOption As QualityOption
    Public Property Change_QualityOption As Boolean


    Public Property Units As Units
    Public Property Change_Units As Boolean

    Public Property VAT As VAT
    Public Property Change_VAT As Boolean

    Public Property RowGroup1 As String
    Public Property Change_RowGroup1 As Boolean
    Public Property RowGroup2 As String
    Public Property Change_RowGroup2 As Boolean


#End Region

#Region "Metodi"


#End Region

End Class
