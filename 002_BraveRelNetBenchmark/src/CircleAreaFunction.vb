' Defines the CircleArea function: it squares its first argument and multiplies by 3.14, and
' reports support only for one argument.
Imports BraveRel

Public Class CircleAreaFunction
    Inherits CFunction

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "CircleArea"
        End Get
    End Property

    Public Overrides Function Evaluate(ByVal ParamArray Values() As Double) As Double
        ' Example: radius 2 gives 3.14 * 2 * 2 = 12.56.
        Return (3.14 * Values(0) * Values(0))

    End Function

    Public Overrides Function MultArgsSupported(ByVal nCount As Integer) As Boolean
        Return (nCount = 1)
    End Function
End Class
