' Item of a subcontractor's owned worksheet-type list, linking the subcontractor to one
' WorkSheetType. Its association name matches the aggregated collection on Subcontractor, which
' ties the two ends together. It cannot be created on its own and does not appear in navigation.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo.Metadata

<DefaultClassOptions()> _
<CreatableItem(False), NavigationItem(False)>
Public Class SubcontractorWorksheetType
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _Subcontractor As Subcontractor
    <Association("Subcontractor-SubcontractorWorksheetType", GetType(Subcontractor))> _
    Public Property Subcontractor() As Subcontractor
        Get
            Return _Subcontractor
        End Get
        Set(ByVal value As Subcontractor)
            SetPropertyValue(Of Subcontractor)("Subcontractor", _Subcontractor, value)
        End Set
    End Property

    ''' <summary>
    ''' Plain reference with no lookup filter, so any WorkSheetType can be chosen.
    ''' </summary>
    Private _WorkSheetType As WorkSheetType
    Public Property WorkSheetType() As WorkSheetType
        Get
            Return _WorkSheetType
        End Get
        Set(ByVal value As WorkSheetType)
            SetPropertyValue(Of WorkSheetType)("WorkSheetType", _WorkSheetType, value)
        End Set
    End Property


End Class
