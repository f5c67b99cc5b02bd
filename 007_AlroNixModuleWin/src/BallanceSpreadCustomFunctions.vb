' Provides the spreadsheet function GETGLBALLANCE, which adds and subtracts trial-balance amounts
' for a list of accounts and returns the total in thousands. Evaluate parses the formula text into
' the instance array _BalanceArray through MakeBalanceArray. GetValuefromArray then walks that
' array and gets each signed term's amount from GetValuefromTrialBallance, which queries the
' object space passed to the constructor. The array is rebuilt on every call, so parsing must come
' before summing.
Imports System.Windows.Forms
Imports DevExpress.Spreadsheet
Imports DevExpress.Spreadsheet.Functions
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base

Public Class BallanceSpreadCustomFunctions
    Implements ICustomFunction
    ''' <summary>
    ''' The header decides which trial balance is read, and the object space runs every lookup.
    ''' </summary>
    Public Sub New(ByVal _p_BallanceHeader As BallanceHeader, ByVal _p_ocur As XPObjectSpace)
        _BallanceHeader = _p_BallanceHeader
        _ocur = _p_ocur
    End Sub

    Private _BallanceHeader As BallanceHeader
    Private _ocur As XPObjectSpace
    Private _BalanceArray() As stBalance


    Private Const functionName As String = "GETGLBALLANCE"

    Public ReadOnly Property Name As String Implements ICustomFunction.Name
        Get
            Return functionName
        End Get
    End Property

    Public Function GetName(ByVal culture As System.Globalization.CultureInfo) As String Implements ICustomFunction.GetName
        Return functionName
    End Function

    ''' <summary>
    ''' Argument 1 picks the period and argument 2 holds the account expression; argument 2 is
    ''' declared optional, yet Evaluate computes only when both are given.
    ''' </summary>
    Private ReadOnly functionParameters() As ParameterInfo = { _
        New ParameterInfo(ParameterType.Value, ParameterAttributes.Required), _
        New ParameterInfo(ParameterType.Value, ParameterAttributes.Optional) _
    }
    Public ReadOnly Property Parameters As ParameterInfo() Implements ICustomFunction.Parameters
        Get
            Return functionParameters
        End Get
    End Property

    Public ReadOnly Property ReturnType As ParameterType Implements ICustomFunction.ReturnType
        Get
            Return ParameterType.Value
        End Get
    End Property

    Public ReadOnly Property Volatile As Boolean Implements ICustomFunction.Volatile
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Any other argument count, or any exception while parsing or querying, returns 0.
    ''' </summary>
    Public Function Evaluate(ByVal parameters As System.Collections.Generic.IList(Of ParameterValue), ByVal context As EvaluationContext) As ParameterValue Implements ICustomFunction.Evaluate
        Dim _Result As Double = 0
        ' Creates 101 slots, 0 to 100, so at most 100 signed terms fit; one more sign throws, and
        ' the call returns 0.
        ReDim _BalanceArray(100)

        Try
            If parameters.Count = 2 Then
                MakeBalanceArray(parameters(1).TextValue)
                ' The sum is scaled to thousands and rounded half away from zero, so 2,500 gives 3
                ' and -1,500 gives -2.
                _Result = Math.Round(GetValuefromArray(CLng(parameters(0).NumericValue)) / 1000, 0, MidpointRounding.AwayFromZero)
            End If
        Catch ex As Exception

        End Try

        Return _Result

    End Function
    ''' <summary>
    ''' T or K sets the side of the current term, + or - opens a new term with that sign, and any
    ''' other character, spaces included, joins the current account number; "+T311-K312" gives the
    ''' terms +,T,311 and -,K,312.
    ''' </summary>
    Private Sub MakeBalanceArray(ByVal _BalanceString As String)
        Dim LastOperation As String = ""
        Dim i As Long
        Dim ix As Long

        ' Const of BALANCE ARRAY 
        Dim LB As Long = LBound(_BalanceArray)
        Dim UB As Long = UBound(_BalanceArray)
        For ix = LB To UB
            _BalanceArray(ix).AccountNumber = ""
            _BalanceArray(ix).Balance = ""
            _BalanceArray(ix).Operation = ""
            _BalanceArray(ix).Side = ""
        Next ix
        i = 0
        For ix = 1 To Len(_BalanceString)
            LastOperation = Mid(_BalanceString, ix, 1)
            If LastOperation = "T" OrElse LastOperation = "K" Then '" T" vagy "K"
                _BalanceArray(i).Side = LastOperation
            ElseIf LastOperation = "+" OrElse LastOperation = "-" Then  '" + vagy "-"
                i = i + 1
                _BalanceArray(i).Operation = LastOperation
            Else
                _BalanceArray(i).AccountNumber = _BalanceArray(i).AccountNumber & LastOperation
            End If
        Next ix
    End Sub
    Private Function GetValuefromArray(ByVal _Mode As Long) As Double
        Dim i As Long, _Result As Double = 0

        ' Const of BALANCE ARRAY 
        Dim LB As Long = LBound(_BalanceArray)
        Dim UB As Long = UBound(_BalanceArray)

        ' Only slots signed + or - count, so text before the first sign, which is kept in slot 0,
        ' is ignored.
        For i = LB To UB
            Select Case _BalanceArray(i).Operation
                Case "+"
                    _Result = _Result + GetValuefromTrialBallance(_Mode, _BalanceArray(i).Side, _BalanceArray(i).AccountNumber)
                Case "-"
                    _Result = _Result - GetValuefromTrialBallance(_Mode, _BalanceArray(i).Side, _BalanceArray(i).AccountNumber)
            End Select
        Next

        Return _Result
    End Function
    Private Function GetValuefromTrialBallance(ByVal _Mode As Long, ByVal _Side As String, ByVal _AccountNumber As String) As Double
        Dim CurrTrialBalanceHeader As TrialBalanceHeader
        Dim CurrTrialBalance As TrialBalance = Nothing
        Dim _Result As Double = 0

        ' Mode 0 reads TrialBalanceHeader; any other value reads TrialBalanceHeaderBefore.
        If _Mode = 0 Then
            CurrTrialBalanceHeader = _BallanceHeader.TrialBalanceHeader
        Else
            CurrTrialBalanceHeader = _BallanceHeader.TrialBalanceHeaderBefore
        End If
        CurrTrialBalance = _ocur.FindObject(Of TrialBalance)(CriteriaOperator.Parse("TrialBalanceHeader=? and AccountNumber=?", CurrTrialBalanceHeader, _AccountNumber))
        ' A missing account, or a side other than T or K, adds 0.
        If CurrTrialBalance IsNot Nothing Then
            If _Side = "T" Then
                _Result = CurrTrialBalance.DebitRAmountHUF
            End If
            If _Side = "K" Then
                _Result = CurrTrialBalance.CreditRAmountHUF
            End If
        End If
        Return _Result
    End Function
    Private Structure stBalance
        Public Side As String
        Public AccountNumber As String
        Public Balance As String
        Public Operation As String

    End Structure
End Class
