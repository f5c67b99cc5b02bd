' Defines a spreadsheet function named GETFACTORINFO for the DevExpress custom function interface.
' It declares a required and an optional reference argument, reports a reference result and is not
' volatile. Evaluate ignores its arguments and context and returns the same fixed text on every
' call.
Imports DevExpress.Spreadsheet.Functions
Imports System.Globalization

Public Class FactoringSpreadCustomFunction
    Implements ICustomFunction
    Const functionName As String = "GETFACTORINFO"

    ''' <summary>
    ''' New ParameterInfo(1) sets the upper bound, so the array holds two entries, in argument
    ''' order.
    ''' </summary>
    ReadOnly functionParameters As ParameterInfo() = New ParameterInfo(1) {New ParameterInfo(ParameterType.Reference, ParameterAttributes.Required), New ParameterInfo(ParameterType.Reference, ParameterAttributes.Optional)}
    Public Function Evaluate(ByVal parameters As System.Collections.Generic.IList(Of ParameterValue), ByVal context As EvaluationContext) As ParameterValue Implements ICustomFunction.Evaluate
        Return "NINCS BEÁLLÍTVA"
    End Function

    ''' <summary>
    ''' The culture is ignored, so every locale sees the same name.
    ''' </summary>
    Public Function GetName(ByVal culture As CultureInfo) As String Implements ICustomFunction.GetName
        Return functionName

    End Function

    Public ReadOnly Property Name() As String Implements ICustomFunction.Name
        Get
            Return functionName
        End Get
    End Property

    Public ReadOnly Property Parameters() As ParameterInfo() Implements ICustomFunction.Parameters
        Get
            Return functionParameters
        End Get
    End Property

    Public ReadOnly Property ReturnType() As ParameterType Implements ICustomFunction.ReturnType
        Get
            Return ParameterType.Reference
        End Get
    End Property

    Public ReadOnly Property Volatile() As Boolean Implements ICustomFunction.Volatile
        Get
            Return False
        End Get
    End Property
End Class
