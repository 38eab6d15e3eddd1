' Compares Doubles within a fixed tolerance, replaces missing values with defaults, and tests
' strings and sequences for emptiness. CompareWithRound is the single source of the tolerance
' rule, and every comparison predicate derives its answer from it, so changing the threshold there
' changes them all.
Namespace MAP
Public Module ProxyExtentions

    Public Enum CompareEnum
        Less = -1
        Equal = 0
        More = 1
    End Enum

#Region "Compare"
    ''' <summary>
    ''' Equal when the values differ by less than 0.0001, otherwise the sign of the difference
    ''' decides. For example, 1.00005 vs 1.0 is Equal, and 1.0002 vs 1.0 is More. A NaN input fails
    ''' both tests and yields Less.
    ''' </summary>
    Public Function CompareWithRound(ByVal FirstValue As Double, ByVal SecondValue As Double) As CompareEnum
        If System.Math.Abs(FirstValue - SecondValue) < 0.0001 Then
            Return CompareEnum.Equal
        ElseIf FirstValue - SecondValue > 0 Then
            Return CompareEnum.More
        Else
            Return CompareEnum.Less
        End If
    End Function
    ''' <summary>
    ''' Only isEqual is declared as an extension; the other comparison predicates must be called as
    ''' ordinary functions.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function isEqual(ByVal FirstValue As Double, ByVal SecondValue As Double) As Boolean
        Return CompareWithRound(FirstValue, SecondValue) = CompareEnum.Equal
    End Function
    Public Function isNotEqual(ByVal FirstValue As Double, ByVal SecondValue As Double) As Boolean
        Return CompareWithRound(FirstValue, SecondValue) <> CompareEnum.Equal
    End Function
    Public Function MoreThen(ByVal FirstValue As Double, ByVal SecondValue As Double) As Boolean
        Return CompareWithRound(FirstValue, SecondValue) = CompareEnum.More
    End Function
    Public Function MoreOrEqual(ByVal FirstValue As Double, ByVal SecondValue As Double) As Boolean
        ' Calls CompareWithRound twice; the result is the same as the comparison not being Less.
        Return CompareWithRound(FirstValue, SecondValue) = CompareEnum.More OrElse CompareWithRound(FirstValue, SecondValue) = CompareEnum.Equal
    End Function
    Public Function LessThen(ByVal FirstValue As Double, ByVal SecondValue As Double) As Boolean
        Return CompareWithRound(FirstValue, SecondValue) = CompareEnum.Less
    End Function
    Public Function LessOrEqual(ByVal FirstValue As Double, ByVal SecondValue As Double) As Boolean
        Return CompareWithRound(FirstValue, SecondValue) = CompareEnum.Less OrElse CompareWithRound(FirstValue, SecondValue) = CompareEnum.Equal
    End Function
#End Region

#Region "NoZero"
    ''' <summary>
    ''' Maps Nothing to 0, or to "" in the String overload, so callers get a usable value instead of
    ''' a null.
    ''' </summary>
    Public Function NoZero(ByVal InputValue As Double?) As Double
        If InputValue.HasValue Then Return CDbl(InputValue) Else Return 0
    End Function
    Public Function NoZero(ByVal InputValue As Integer?) As Integer
        If InputValue.HasValue Then Return CInt(InputValue) Else Return 0
    End Function
    Public Function NoZero(ByVal InputValue As String) As String
        If String.IsNullOrEmpty(InputValue) Then Return "" Else Return InputValue
    End Function
#End Region

#Region "IsNullOrEmpty"
    <System.Runtime.CompilerServices.Extension()> _
    Public Function IsNullOrEmpty(ByVal InputValue As String) As Boolean
        Return String.IsNullOrEmpty(InputValue)
    End Function
    <System.Runtime.CompilerServices.Extension()> _
    Public Function IsNotNullOrEmpty(ByVal InputValue As String) As Boolean
        Return Not IsNullOrEmpty(InputValue)
    End Function
    ''' <summary>
    ''' Because of covariance, this matches sequences of reference types such as List(Of String),
    ''' but not value-type sequences such as List(Of Integer). Nothing and a sequence with no
    ''' elements both count as empty.
    ''' </summary>
    Public Function IsNullOrEmpty(ByVal InputValue As IEnumerable(Of Object)) As Boolean
        Return (InputValue Is Nothing OrElse InputValue.Count <= 0)
    End Function
    Public Function IsNotNullOrEmpty(ByVal InputValue As IEnumerable(Of Object)) As Boolean
        Return Not IsNullOrEmpty(InputValue)
    End Function
#End Region

End Module

Public Class Utils

End Class
End Namespace
