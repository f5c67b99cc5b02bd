' Links one HRPerson to one WorkSheet_Header as a separate persistent record, so a header can
' carry any number of people. Records are neither offered in the New menu nor in navigation, so
' they are made and listed through the header's side of the association.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC

<DefaultClassOptions>
<CreatableItem(False)>
<NavigationItem(False)>
Public Class WorkSheet_Header_HRPerson
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _WorkSheet_Header As WorkSheet_Header
    ''' <summary>
    ''' XPO pairs this end with the header's collection by this exact name, so renaming either side
    ''' breaks the link.
    ''' </summary>
    <Association("WorkSheet_Header-WorkSheet_Header_HRPerson")>
    Public Property WorkSheet_Header As WorkSheet_Header
        Get
            Return _WorkSheet_Header
        End Get
        Set(value As WorkSheet_Header)
            SetPropertyValue(Of WorkSheet_Header)(NameOf(WorkSheet_Header), _WorkSheet_Header, value)
        End Set
    End Property

    Private _HRPerson As HRPerson
    ''' <summary>
    ''' A plain reference with no association, so the person keeps no back-collection of these link
    ''' records.
    ''' </summary>
    Public Property HRPerson As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(value As HRPerson)
            SetPropertyValue(Of HRPerson)(NameOf(HRPerson), _HRPerson, value)
        End Set
    End Property
End Class
