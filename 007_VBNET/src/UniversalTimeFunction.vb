' Adds a ToUniversalTime function that takes one date operand, as ticks in a Double, and returns
' the ticks of its UTC equivalent. Its result is declared as DateTime so it can feed other date
' functions.
Imports BraveRel

Public Class UniversalTimeFunction
	Inherits CFunction

	Public Overrides ReadOnly Property Name() As String
		Get
			Return "ToUniversalTime"
		End Get
	End Property

	Public Overrides ReadOnly Property ReturnType() As OperandType
		Get
			Return OperandType.DateTime
		End Get
	End Property

       Public Overloads Overrides Function Validate(ByVal ParamArray Types() As OperandType) As Boolean
           Return Types(0) = OperandType.DateTime
       End Function

       Public Overloads Overrides Function Evaluate(ByVal ParamArray Values() As Double) As Double
           ' A Date built from ticks has an unspecified kind, which ToUniversalTime treats as
           ' local time and shifts by the local offset.
           Dim dtTmpValue As New Date(Convert.ToInt64(Values(0)))
           Evaluate = dtTmpValue.ToUniversalTime().Ticks
       End Function

       Public Overloads Overrides Function MultArgsSupported(ByVal nCount As Integer) As Boolean
           Return nCount = 1
       End Function
End Class
