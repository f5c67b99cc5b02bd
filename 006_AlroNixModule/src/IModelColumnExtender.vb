' Derives a column's hide-if-zero flag from the same flag on its model member, so a setting on the
' member carries over to the columns that show it.
Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports System

<DomainLogic(GetType(IModelColumnExtender))> _
Public NotInheritable Class IModelColumnExtenderLogic
    ''' <summary>
    ''' A column without a member gets False, so its values are shown. The member node must
    ''' implement IModelMemberAllowSort for the cast to succeed.
    ''' </summary>
    Public Shared Function Get_HideValueIfZero(ByVal modelColumn As IModelColumn) As Boolean
        If modelColumn.ModelMember IsNot Nothing Then
            Return CType(modelColumn.ModelMember, IModelMemberAllowSort).HideValueIfZero
        End If
        Return False
    End Function
End Class


#If REPEATED_IN_MODELINTERFACE Then
Public Interface IModelColumnExtender
    Inherits IModelColumnAllowSort

    <Browsable(True)> _
    <DisplayName("Hide value if zero")> _
    <Category("Kinézet")> _
    ReadOnly Property HideValueIfZero() As Boolean

End Interface
#End If
