' Supplies a one-argument CircleArea user function that the parser can call by name.
Option Explicit On

Imports System
Imports Microsoft.VisualBasic
Imports BraveRel

Public Class CircleAreaFunction
	Inherits BraveRel.CFunction

	Overrides ReadOnly Property Name() As String
		Get
			Name = "CircleArea"
		End Get
	End Property

	Public Overrides Function Evaluate(ByVal ParamArray Values() As Double) As Double
		' Uses 3.14 for pi, so radius 2 gives 3.14*2*2 = 12.56.
		Evaluate = 3.14 * Values(0) * Values(0)
	End Function

	Public Overrides Function MultArgsSupported(ByVal nCount As Integer) As Boolean
		MultArgsSupported = (nCount = 1)
	End Function

End Class
