' Adds an Age function to the parser that takes exactly one date operand, received as ticks in a
' Double. It returns the whole years from that date to today, or 0 for a date that is not before
' today.
Imports BraveRel

Public Class AgeFunction
       Inherits CFunction

       Public Overrides ReadOnly Property Name() As String
           Get
               Return "Age"
           End Get
       End Property

       Public Overloads Overrides Function Validate(ByVal ParamArray Types() As OperandType) As Boolean
           Return Types(0) = OperandType.DateTime
       End Function

       Public Overloads Overrides Function Evaluate(ByVal ParamArray Values() As Double) As Double
           Dim dtBirthDate As Date = New Date(Convert.ToInt64(Values(0)))

           If dtBirthDate < Today Then
               Evaluate = DateDiff(DateInterval.Year, dtBirthDate, Today)
               ' DateDiff counts year boundaries crossed, so a birthday still ahead this year
               ' would add one year too many; that year is subtracted here.
               If DateSerial(Today.Year, dtBirthDate.Month, dtBirthDate.Day) > Today Then Evaluate -= 1
           Else
               Evaluate = 0
           End If
       End Function

       Public Overloads Overrides Function MultArgsSupported(ByVal nCount As Integer) As Boolean
           Return nCount = 1
       End Function
End Class
