' Defines the RectArea function: it multiplies its first two arguments, and reports support only
' for an argument count of two.
Imports BraveRel
Imports Microsoft.VisualBasic


Public Class RectAreaFunction
    Inherits BraveRel.CFunction


    Public Overrides ReadOnly Property Name() As String
        Get
            Return "RectArea"
        End Get
    End Property

    Public Overrides Function Evaluate(ByVal ParamArray Values() As Double) As Double
        ' Example: width 3 and height 4 give 12.
        Return Values(0) * Values(1)
    End Function

    Public Overrides Function MultArgsSupported(ByVal nCount As Integer) As Boolean
        Return (nCount = 2)
    End Function
End Class
