' Supplies a two-argument RectArea user function that multiplies width by height.
Option Explicit On

Imports System
Imports Microsoft.VisualBasic

Public Class RectAreaFunction
	Inherits BraveRel.CFunction

	Overrides ReadOnly Property Name() As String
		Get
			Name = "RectArea"
		End Get
	End Property

	Public Overrides Function Evaluate(ByVal ParamArray Values() As Double) As Double
		' Only the first two values are read, so width 3 and height 4 give 12.
		Evaluate = Values(0) * Values(1)
	End Function

	Public Overrides Function MultArgsSupported(ByVal nCount As Integer) As Boolean
		MultArgsSupported = (nCount = 2)
	End Function

End Class
