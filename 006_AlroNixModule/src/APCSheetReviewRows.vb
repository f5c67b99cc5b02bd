' Defines a persistent XPO review row that ties an APCSheetReviewHeader to an
' APCSheetByTerritorial record. It holds an estimated rate, a total derived from that rate, and an
' estimated execution date. The rate's setter fills the total, while the other properties only
' store their values through SetPropertyValue.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation

<DefaultClassOptions>
<NavigationItem(False)><CreatableItem(False)>
Public Class APCSheetReviewRows
    Inherits BaseObject
    Sub   New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction
        'Place here your initialization code.
    End Sub

    ''' <summary>
    ''' Neither reference has an Association attribute, so XPO stores both as plain keys with no
    ''' collection on the other side.
    ''' </summary>
    Public Property APCSheetReviewHeader() As APCSheetReviewHeader
        Get
            Return _APCSheetReviewHeader
        End Get
        Set(ByVal value As APCSheetReviewHeader)
            SetPropertyValue("APCSheetReviewHeader", _APCSheetReviewHeader, value)
        End Set
    End Property
    Private _APCSheetReviewHeader As APCSheetReviewHeader
    Public Property APCSheetByTerritorial() As APCSheetByTerritorial
        Get
            Return _APCSheetByTerritorial
        End Get
        Set(ByVal value As APCSheetByTerritorial)
            SetPropertyValue("APCSheetByTerritorial", _APCSheetByTerritorial, value)
        End Set
    End Property
    Private _APCSheetByTerritorial As APCSheetByTerritorial
    Public Property EstimatedHato As Double
        Get
            Return _EstimatedHato
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("EstimatedHato", _EstimatedHato, value)
            ' Recomputed only on edits, not while XPO loads or saves, so stored totals read back
            ' unchanged. The total is taken only once APCSheetByTerritorial is assigned, since its
            ' Area is read here. Example: 2.5 per area with Area 40 gives 100. Changing
            ' APCSheetByTerritorial later does not recompute the total.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving AndAlso APCSheetByTerritorial IsNot Nothing Then
                Estimatedto = value * APCSheetByTerritorial.Area
            End If
        End Set
    End Property
    Private _EstimatedHato As Double
    ''' <summary>
    ''' Estimatedto can also be set directly, and that value stays until EstimatedHato is next
    ''' edited and overwrites it.
    ''' </summary>
    Public Property Estimatedto As Double
        Get
            Return _Estimatedto
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Estimatedto", _Estimatedto, value)
        End Set
    End Property
    Private _Estimatedto As Double

    ''' <summary>
    ''' Being a DateTime value type, the date holds DateTime.MinValue until something is assigned.
    ''' </summary>
    Public Property EstimatedDateExecution As DateTime
        Get
            Return _EstimatedDateExecution
        End Get
        Set(ByVal value As DateTime)
            ' The generic overload records the change in the same way as the untyped
            ' SetPropertyValue calls above.
            SetPropertyValue(Of DateTime)("EstimatedDateExecution", _EstimatedDateExecution, value)
        End Set
    End Property
    Private _EstimatedDateExecution As DateTime
End Class
